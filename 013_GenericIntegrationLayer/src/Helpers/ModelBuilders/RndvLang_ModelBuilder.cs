/*
 * Adds the RndvLang entity to an OData model as the entity set RndvLang, keyed on LANGUAGE alone,
 * and overrides only the key and entity-set hooks.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLang_ModelBuilder : ModelBuilderBase<RndvLang>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLang> typeConfig)
        {
            typeConfig.HasKey(x => x.LANGUAGE);
        }

        protected override EntitySetConfiguration<RndvLang> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLang>("RndvLang");
        }
    }
}
