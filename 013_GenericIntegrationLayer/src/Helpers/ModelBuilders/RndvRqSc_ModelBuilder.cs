/*
 * Describes the RndvRqSc entity to an OData model. It is keyed on RQ and SC together and exposed
 * as the RndvRqSc entity set.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqSc_ModelBuilder : ModelBuilderBase<RndvRqSc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqSc> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.SC);
        }

        protected override EntitySetConfiguration<RndvRqSc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqSc>("RndvRqSc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqSc> typeConfig)
        {
            // Only these five properties are hidden, and everything else on RndvRqSc stays in the
            // model under its own name.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
