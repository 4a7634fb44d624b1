/*
 * Registers RndvUpTk in the OData model with the composite key UP, VERSION and TK and an entity
 * set named RndvUpTk. Its property rules are short: IS_ENABLED is swapped for its string form and
 * RndvUp is hidden.
 */
using System.Web;
using System.Web.Http;
using System.Net.Http;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Security;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvUpTk_ModelBuilder : ModelBuilderBase<RndvUpTk>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvUpTk> typeConfig)
        {
            typeConfig.HasKey(x => x.UP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.TK);
        }

        protected override EntitySetConfiguration<RndvUpTk> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvUpTk>("RndvUpTk");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvUpTk> typeConfig)
        {
            // Ignore other properties
            typeConfig.Ignore(x => x.IS_ENABLED);
            // With IS_ENABLED ignored, IS_ENABLED_STR takes over that name, so clients read the
            // string value under IS_ENABLED.
            typeConfig.Property(x => x.IS_ENABLED_STR).Name = "IS_ENABLED";
            typeConfig.Ignore(x => x.RndvUp);
        }
    }
}
