/*
 * Shapes the OData view of RndvWpAu: a composite key, the "RndvWpAu" entity set, and a property
 * list where raw columns are hidden behind renamed variants. These methods override hooks of
 * ModelBuilderBase, and RndvWp_ModelBuilder runs this builder through BuildModel.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWpAu_ModelBuilder : ModelBuilderBase<RndvWpAu>
    {
        #region ModelBuilderBase
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWpAu> typeConfig)
        {
            // Each HasKey call adds a key part, so WP, AU and AUSEQ together identify one row.
            typeConfig.HasKey(x => x.WP);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvWpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWpAu>("RndvWpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWpAu> typeConfig)
        {
            // VALUE is dropped first so VALUE_MAIN can be exposed under that name without two
            // properties sharing it.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvWpAuLang);
            typeConfig.Ignore(x => x.RndvWp);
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
