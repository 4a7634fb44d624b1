/*
 * Shapes the OData view of RndvWsIcAu: a five-part key, the "RndvWsIcAu" entity set, and the same
 * VALUE renaming and hidden members as the other attribute builders.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsIcAu_ModelBuilder : ModelBuilderBase<RndvWsIcAu>
    {
        #region ModelBuilderBase
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsIcAu> typeConfig)
        {
            // Five HasKey calls build one composite key, so addressing a single entry takes all
            // five values: WS, IC, ICNODE, AU and AUSEQ.
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvWsIcAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsIcAu>("RndvWsIcAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsIcAu> typeConfig)
        {
            // Hiding VALUE frees the name for VALUE_MAIN, and VALUE_COMPUTED is published as
            // VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvWsIc);
            typeConfig.Ignore(x => x.RndvWsIcAuLang);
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
