/*
 * Configures RndvWsSc with a key of WS and ROWNR, hides several properties, and adds the
 * RndvWsScIi and RndvWsScMe entities to the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsSc_ModelBuilder : ModelBuilderBase<RndvWsSc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsSc> typeConfig)
        {
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.ROWNR);
        }

        protected override EntitySetConfiguration<RndvWsSc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsSc>("RndvWsSc");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsSc> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSc);
            typeConfig.Ignore(x => x.RndvWs);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Both child builders share this ODataModelBuilder, so their entity sets join the same
            // model; each of them has WS and ROWNR as its first key parts, with further parts
            // after them.
            new RndvWsScIi_ModelBuilder().BuildModel(builder);
            new RndvWsScMe_ModelBuilder().BuildModel(builder);
        }
    }
}
