/*
 * Describes how RndvSchEvIc rows are exposed through OData: a three-part key, an entity set named
 * after the type, and a public property list where string and text variants stand in under the
 * original column names. Navigation properties and history-tracking fields are removed, so the set
 * publishes flat rows only.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSchEvIc_ModelBuilder : ModelBuilderBase<RndvSchEvIc>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSchEvIc> typeConfig)
        {
            // HasKey calls add up, so EV, IC and ICNODE together form a composite key, and a row
            // is addressed only by all three values.
            typeConfig.HasKey(x => x.EV);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override EntitySetConfiguration<RndvSchEvIc> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSchEvIc>(nameof(RndvSchEvIc));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSchEvIc> typeConfig)
        {
            // Each raw field is ignored and its _STR counterpart is published under the raw name,
            // so clients see the string form; ignoring first keeps one property per name.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            // For text fields, _MAIN takes the original name and _COMPUTED is published with a
            // _TRANSLATED suffix, e.g. DSP_TITLE_COMPUTED becomes DSP_TITLE_TRANSLATED.
            typeConfig.Ignore(x => x.IC_SHORT_DESC);
            typeConfig.Property(x => x.IC_SHORT_DESC_MAIN).Name = "IC_SHORT_DESC";
            typeConfig.Property(x => x.IC_SHORT_DESC_COMPUTED).Name = "IC_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            // Related entities and language rows are dropped, so no navigation links appear in the
            // model.
            typeConfig.Ignore(x => x.RndvSchEvIis);
            typeConfig.Ignore(x => x.RndvSchEvIcAc);
            typeConfig.Ignore(x => x.RndvSchEvIcLang);
            typeConfig.Ignore(x => x.RndvSchEv);

            // These tracking fields are ignored here just as in RndvSchAu_ModelBuilder.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
