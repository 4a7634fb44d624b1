/*
 * Configures how the RndvWs entity appears in an OData model: keyed by WS, published as the
 * "RndvWs" entity set, with several raw properties swapped for string or split-text versions under
 * the original names. Navigation collections and history bookkeeping fields are kept out of the
 * model, and three related builders are run against the same ODataModelBuilder so their entity
 * sets join it.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWs_ModelBuilder : ModelBuilderBase<RndvWs>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWs> typeConfig)
        {
            // A single HasKey call makes WS the whole key, unlike the composite keys built by
            // chained calls in the other builders.
            typeConfig.HasKey(x => x.WS);
        }

        protected override EntitySetConfiguration<RndvWs> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWs>("RndvWs");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWs> typeConfig)
        {
            // The raw property is ignored before its _STR version is renamed to the raw name, so
            // the model does not hold two properties called COMPLETE; clients see the string value
            // under that name.
            typeConfig.Ignore(x => x.COMPLETE);
            typeConfig.Property(x => x.COMPLETE_STR).Name = "COMPLETE";

            typeConfig.Ignore(x => x.WT_TP);
            typeConfig.Property(x => x.WT_TP_STR).Name = "WT_TP";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            typeConfig.Ignore(x => x.ALLOW_ANY_IP);
            typeConfig.Property(x => x.ALLOW_ANY_IP_STR).Name = "ALLOW_ANY_IP";

            // Text fields split in two: the _MAIN value takes the original name and the _COMPUTED
            // value gets a _TRANSLATED suffix, giving DESCRIPTION and DESCRIPTION_TRANSLATED.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.WT_SHORT_DESC);
            typeConfig.Property(x => x.WT_SHORT_DESC_MAIN).Name = "WT_SHORT_DESC";
            typeConfig.Property(x => x.WT_SHORT_DESC_COMPUTED).Name =
                "WT_SHORT_DESC_TRANSLATED";


            // Navigation properties are dropped, so related rows cannot be reached through this
            // entity in the model.
            typeConfig.Ignore(x => x.RndvWsAc);
            typeConfig.Ignore(x => x.RndvUs);
            typeConfig.Ignore(x => x.RndvWsLang);
            typeConfig.Ignore(x => x.RndvWsIi);
            typeConfig.Ignore(x => x.RndvWsScIi);
            typeConfig.Ignore(x => x.RndvWsScMe);
            typeConfig.Ignore(x => x.RndvWt);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        /// <summary>
        /// Each child builder gets the same ODataModelBuilder, so its entity set is added to this
        /// model.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvWsAu_ModelBuilder().BuildModel(builder);
            new RndvWsIc_ModelBuilder().BuildModel(builder);
            new RndvWsSc_ModelBuilder().BuildModel(builder);
        }
    }
}
