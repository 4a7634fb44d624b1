/*
 * Shapes the OData model for RndvStSt through the ModelBuilderBase hooks: a four-part key, an
 * entity set named after the class, and properties hidden or renamed.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStSt_ModelBuilder : ModelBuilderBase<RndvStSt>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStSt> typeConfig)
        {
            // ST, VERSION, ST_CHILD and SEQ together make up the composite key.
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.ST_CHILD);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvStSt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStSt>(nameof(RndvStSt)); ;
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStSt> typeConfig)
        {
            typeConfig.Ignore(x => x.FREQ_TP);
            // Each ignored property hands its name to its _STR counterpart; this file does so for
            // four pairs, DELAY_UNIT included.
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";
            // EnableHistory, TR_SEQ, EV_SEQ, WHAT and WHAT_DESCRIPTION are left out of the model,
            // the same five as in the RndvStPp, RndvStPrFreq and RndvStypeApproval builders.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
