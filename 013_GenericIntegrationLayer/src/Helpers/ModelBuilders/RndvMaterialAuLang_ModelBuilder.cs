/*
 * Registers RndvMaterialAuLang in the OData model under its class name, keyed jointly by MA, AUSEQ
 * and LANG_ID, and keeps the ParentEntity navigation and the LanguageId and LanguageValue members
 * out of the model.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMaterialAuLang_ModelBuilder : ModelBuilderBase<RndvMaterialAuLang>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMaterialAuLang> typeConfig)
        {
            // The three HasKey calls build one composite key, so only all three values together
            // identify an entity.
            typeConfig.HasKey(x => x.MA);
            typeConfig.HasKey(x => x.AUSEQ);
            typeConfig.HasKey(x => x.LANG_ID);
        }

        protected override EntitySetConfiguration<RndvMaterialAuLang> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMaterialAuLang>("RndvMaterialAuLang");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMaterialAuLang> typeConfig)
        {
            typeConfig.Ignore(x => x.ParentEntity);
            typeConfig.Ignore(x => x.LanguageId);
            typeConfig.Ignore(x => x.LanguageValue);
        }
    }
}
