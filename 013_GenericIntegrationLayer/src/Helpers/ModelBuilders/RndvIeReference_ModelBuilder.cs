/*
 * Publishes RndvIeReference as an OData entity set keyed on IE and VERSION. It hides the RndvIe
 * navigation property and a group of scalar fields.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIeReference_ModelBuilder : ModelBuilderBase<RndvIeReference>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIeReference> typeConfig)
        {
            // The two HasKey calls form a composite key, so a lookup supplies both IE and VERSION.
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.VERSION);
        }


        protected override EntitySetConfiguration<RndvIeReference> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIeReference>("RndvIeReference");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIeReference> typeConfig)
        {
            //Ignore navigation properties
            typeConfig.Ignore(x => x.RndvIe);
            // These scalar fields are removed from the published type along with the navigation
            // property.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
