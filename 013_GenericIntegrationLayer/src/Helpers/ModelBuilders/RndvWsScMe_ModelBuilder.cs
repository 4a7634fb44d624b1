/*
 * Configures RndvWsScMe for the OData model with a nine-part composite key, an entity set of the
 * same name, one property exposed in string form and several properties left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsScMe_ModelBuilder : ModelBuilderBase<RndvWsScMe>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsScMe> typeConfig)
        {
            // All nine properties together identify a row, so a lookup by key must supply every
            // one of them.
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.ROWNR);
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
        }

        protected override EntitySetConfiguration<RndvWsScMe> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsScMe>("RndvWsScMe");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsScMe> typeConfig)
        {
            // Clients receive FIXED_POSITION as the value of FIXED_POSITION_STR; the original is
            // ignored so the two do not share one name.
            typeConfig.Ignore(x => x.FIXED_POSITION);
            typeConfig.Property(x => x.FIXED_POSITION_STR).Name = "FIXED_POSITION";
            typeConfig.Ignore(x => x.RndvScMe);
            typeConfig.Ignore(x => x.RndvWs);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
