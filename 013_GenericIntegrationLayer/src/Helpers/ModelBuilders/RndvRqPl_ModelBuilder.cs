/*
 * Describes the RndvRqPl entity to an OData model. It is keyed on the pair RQ and PL, exposed as
 * the RndvRqPl entity set, and has RndvPl and five other properties left out of the model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqPl_ModelBuilder : ModelBuilderBase<RndvRqPl>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRqPl> typeConfig)
        {
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.PL);
        }

        protected override EntitySetConfiguration<RndvRqPl> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The string given here becomes the entity set's name in the model, so it is the name
            // clients see, and renaming it changes that name.
            return builder.EntitySet<RndvRqPl>("RndvRqPl");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRqPl> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvPl);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
