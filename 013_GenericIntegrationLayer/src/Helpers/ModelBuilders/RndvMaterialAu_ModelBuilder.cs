/*
 * Configures RndvMaterialAu for the OData model with a composite key of MA, AU and AUSEQ and an
 * entity set named after the type. It drops the navigation members, along with EnableHistory,
 * TR_SEQ, EV_SEQ, WHAT and WHAT_DESCRIPTION.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMaterialAu_ModelBuilder : ModelBuilderBase<RndvMaterialAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMaterialAu> typeConfig)
        {
            typeConfig.HasKey(x => x.MA);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvMaterialAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMaterialAu>("RndvMaterialAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMaterialAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);
            // VALUE is ignored so that VALUE_MAIN can be published as VALUE, with VALUE_COMPUTED
            // alongside it as VALUE_TRANSLATED.
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvMaterial);
            typeConfig.Ignore(x => x.RndvMaterialAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
