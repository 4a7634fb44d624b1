/*
 * Adds RndvMaterialLang to the OData model as the RndvMaterialLang entity set, keyed jointly by MA
 * and LANG_ID, and hides the LanguageId member.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMaterialLang_ModelBuilder : ModelBuilderBase<RndvMaterialLang>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMaterialLang> typeConfig)
        {
            // Both HasKey calls feed one composite key, so neither value alone identifies an
            // entity.
            typeConfig.HasKey(x => x.MA);
            typeConfig.HasKey(x => x.LANG_ID);
        }

        protected override EntitySetConfiguration<RndvMaterialLang> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMaterialLang>("RndvMaterialLang");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMaterialLang> typeConfig)
        {
            typeConfig.Ignore(x => x.LanguageId);
        }
    }
}
