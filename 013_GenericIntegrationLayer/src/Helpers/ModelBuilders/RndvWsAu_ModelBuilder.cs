/*
 * Shapes the OData view of RndvWsAu the way the RndvWpAu builder does, with WS in place of WP: a
 * composite key, the "RndvWsAu" entity set, and VALUE replaced by its main and translated
 * variants.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsAu_ModelBuilder : ModelBuilderBase<RndvWsAu>
    {
        #region ModelBuilderBase
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsAu> typeConfig)
        {
            // WS, AU and AUSEQ together form the key, and a request must give all three to reach
            // one entry.
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvWsAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsAu>("RndvWsAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            // Parent and language navigations, plus the history fields, stay out of the OData
            // type.
            typeConfig.Ignore(x => x.RndvWs);
            typeConfig.Ignore(x => x.RndvWsAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }
        #endregion
    }
}
