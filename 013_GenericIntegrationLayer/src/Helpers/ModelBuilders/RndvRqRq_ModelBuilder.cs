/*
 * Describes the RndvRqRq entity to an OData model. It is keyed on RQ plus RQ_CHILD, exposed as the
 * RndvRqRq entity set, and has five properties hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqRq_ModelBuilder : ModelBuilderBase<RndvRqRq>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqRq> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.RQ_CHILD);
        }

        protected override EntitySetConfiguration<RndvRqRq> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqRq>("RndvRqRq");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqRq> typeConfig)
        {
            // Ignored properties do not appear in the model, so clients can neither read them nor
            // query on them.
            typeConfig.Ignore(x => x.WHAT);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
