/*
 * Publishes RndvIeSpin as an OData entity set keyed on VERSION and IE. It hides five scalar fields
 * and renames nothing.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIeSpin_ModelBuilder : ModelBuilderBase<RndvIeSpin>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIeSpin> typeConfig)
        {
            // Both calls add to the same key, giving a composite key of VERSION and IE.
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
        }


        protected override EntitySetConfiguration<RndvIeSpin> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIeSpin>("RndvIeSpin");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIeSpin> typeConfig)
        {
            // No navigation property is ignored for this type; only these five fields are hidden.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

    }
}
