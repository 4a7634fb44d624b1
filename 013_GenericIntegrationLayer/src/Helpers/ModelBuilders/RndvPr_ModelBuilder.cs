/*
 * Configures RndvPr for the OData model with a PR plus VERSION composite key and an entity set
 * named after the type. Typed properties are replaced by _STR counterparts published under their
 * original names. Text fields are split into a main value under the old name and a computed value
 * with a _TRANSLATED suffix. BuildRelatedEntities passes the same builder to the RndvPrMt,
 * RndvPrCy and RndvPrAu builders, so building this entity registers those sets as well.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPr_ModelBuilder : ModelBuilderBase<RndvPr>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPr> typeConfig)
        {
            // Two HasKey calls give a composite key; the RndvPrMt key repeats PR and VERSION and
            // adds MT and SEQ.
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvPr> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPr>("RndvPr");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPr> typeConfig)
        {
            // The same pattern holds for all twelve pairs down to TRANSFERRED: the original is
            // ignored, then its _STR property takes the freed name, so IS_TEMPLATE_STR appears to
            // clients as IS_TEMPLATE.
            typeConfig.Ignore(x => x.IS_TEMPLATE);
            typeConfig.Property(x => x.IS_TEMPLATE_STR).Name = "IS_TEMPLATE";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore(x => x.CONFIRM_UID);
            typeConfig.Property(x => x.CONFIRM_UID_STR).Name = "CONFIRM_UID";

            typeConfig.Ignore(x => x.DEF_VAL_TP);
            typeConfig.Property(x => x.DEF_VAL_TP_STR).Name = "DEF_VAL_TP";

            typeConfig.Ignore(x => x.ALLOW_ANY_MT);
            typeConfig.Property(x => x.ALLOW_ANY_MT_STR).Name = "ALLOW_ANY_MT";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";

            typeConfig.Ignore(x => x.CALC_METHOD);
            typeConfig.Property(x => x.CALC_METHOD_STR).Name = "CALC_METHOD";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

            // Each text field becomes two published properties: DESCRIPTION_MAIN takes the name
            // DESCRIPTION and DESCRIPTION_COMPUTED becomes DESCRIPTION_TRANSLATED. DEF_VAL and
            // SHORT_DESC below are split the same way.
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            typeConfig.Ignore(x => x.DEF_VAL);
            typeConfig.Property(x => x.DEF_VAL_MAIN).Name = "DEF_VAL";
            typeConfig.Property(x => x.DEF_VAL_COMPUTED).Name = "DEF_VAL_TRANSLATED";

            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            // The history and sequence properties, and WHAT with its description, are left out of
            // the published shape, as in the RndvPrMt and RndvPrMtAu builders.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);


            // All eight navigation properties are kept out of the model, so RndvPr publishes no
            // navigation links.
            typeConfig.Ignore(x => x.RndvPpPr);
            typeConfig.Ignore(x => x.RndvPpPr1);
            typeConfig.Ignore(x => x.RndvScPa);
            typeConfig.Ignore(x => x.RndvPrAc);
            typeConfig.Ignore(x => x.RndvPpPrAu);
            typeConfig.Ignore(x => x.RndvPrLang);
            typeConfig.Ignore(x => x.RndvEnIiPs);
            typeConfig.Ignore(x => x.RndvIpIePs);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // The RndvPrMt builder in turn builds RndvPrMtAu, so this call adds two entity sets to
            // the shared builder.
            new RndvPrMt_ModelBuilder().BuildModel(builder);

            new RndvPrCy_ModelBuilder().BuildModel(builder);
            new RndvPrAu_ModelBuilder().BuildModel(builder);
        }
    }
}
