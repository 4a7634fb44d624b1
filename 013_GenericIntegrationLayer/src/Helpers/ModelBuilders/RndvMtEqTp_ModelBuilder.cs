/*
 * Describes RndvMtEqTp to an OData model: a composite key of MT, VERSION and EQ_TP, an entity set
 * named after the class via nameof, and members left out of it.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMtEqTp_ModelBuilder : ModelBuilderBase<RndvMtEqTp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtEqTp> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.EQ_TP);
        }

        protected override EntitySetConfiguration<RndvMtEqTp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtEqTp>(nameof(RndvMtEqTp));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtEqTp> typeConfig)
        {
            // Neither RndvMt nor RndvEqTp is exposed here, and the five fields after them are
            // dropped as in the other builders.
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvEqTp);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
