/*
 * Publishes RndvIeLy as an OData entity set with a four-part key. Its two navigation properties
 * and several scalar fields are removed, and no property is renamed here.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIeLy_ModelBuilder : ModelBuilderBase<RndvIeLy>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIeLy> typeConfig)
        {
            // The key combines VERSION, IE, LY and LY_VERSION, so each OData key lookup must give
            // all four values.
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.LY);
            typeConfig.HasKey(x => x.LY_VERSION);
        }


        protected override EntitySetConfiguration<RndvIeLy> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIeLy>("RndvIeLy");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIeLy> typeConfig)
        {
            //Ignore navigation properties
            typeConfig.Ignore(x => x.RndvIe);
            typeConfig.Ignore(x => x.RndvLy);
            // Beyond the navigation properties, these scalar fields are hidden as well.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // LY_SHORT_DESC is hidden too, so the type exposes no short description field.
            typeConfig.Ignore(x => x.LY_SHORT_DESC);
        }  
    }
}
