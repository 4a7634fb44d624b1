/*
 * Configures RndvPpSpc for an OData model by overriding three ModelBuilderBase hooks. The hooks
 * set a ten-column composite key, register an entity set named RndvPpSpc, and drop five members
 * from the model. As with RndvPpSpa and RndvPpSpb, nothing is renamed and no related builder is
 * run.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPpSpc_ModelBuilder : ModelBuilderBase<RndvPpSpc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPpSpc> typeConfig)
        {
            // The ten HasKey calls together make one composite key; leaving any out would let rows
            // that differ only in that column share a key.
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvPpSpc> RegisterEntitySet(
            ODataModelBuilder builder)
        {
            // The entity set name given here is what clients address in request URLs.
            return builder.EntitySet<RndvPpSpc>("RndvPpSpc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPpSpc> typeConfig)
        {
            // These five members are omitted from the model, so they never appear in responses or
            // query options.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
