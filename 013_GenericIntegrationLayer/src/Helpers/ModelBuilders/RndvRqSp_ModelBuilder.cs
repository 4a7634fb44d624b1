/*
 * Describes the RndvRqSp entity to an OData model. It is keyed on RQ, SP and SP_VERSION together
 * and exposed as the RndvRqSp entity set.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqSp_ModelBuilder : ModelBuilderBase<RndvRqSp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqSp> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
        }

        protected override EntitySetConfiguration<RndvRqSp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqSp>("RndvRqSp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqSp> typeConfig)
        {
            // Only RndvSp is hidden, so any other property RndvRqSp has stays in the model under
            // its own name.
            typeConfig.Ignore(x => x.RndvSp);
        }
    }
}
