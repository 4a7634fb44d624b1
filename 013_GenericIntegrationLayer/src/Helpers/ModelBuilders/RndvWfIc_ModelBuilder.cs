/*
 * Configures how RndvWfIc appears in the OData model: keyed by WF, IC and ICNODE and exposed as
 * the RndvWfIc set. Seven flag-like fields are replaced by their _STR counterparts under the
 * original name. Three text fields each become a _MAIN property under the original name and a
 * _COMPUTED property under that name with _TRANSLATED appended. Child collections, the language
 * link and the history fields are hidden.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfIc_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfIc>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIc> typeConfig)
        {
            typeConfig.HasKey(x => x.WF);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RnD.Model.EF.RndvWfIc> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfIc>("RndvWfIc");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIc> typeConfig)
        {
            // Each flag follows one pattern: ignore the original property, then give its _STR twin
            // the original name. A client asking for IS_PROTECTED therefore gets the string form.
            // Dropping the Ignore line would leave two properties claiming one name.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = nameof(RnD.Model.EF.RndvWfIc.IS_PROTECTED);
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = nameof(RnD.Model.EF.RndvWfIc.HIDDEN);
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RnD.Model.EF.RndvWfIc.LOG_HS);
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = nameof(RnD.Model.EF.RndvWfIc.ALLOW_MODIFY);
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = nameof(RnD.Model.EF.RndvWfIc.ACTIVE);
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = nameof(RnD.Model.EF.RndvWfIc.AR);
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = nameof(RnD.Model.EF.RndvWfIc.FREQ_TP);
            // For text fields the pair splits in two: IC_SHORT_DESC_MAIN is published as
            // IC_SHORT_DESC, and IC_SHORT_DESC_COMPUTED as IC_SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.IC_SHORT_DESC);
            typeConfig.Property(x => x.IC_SHORT_DESC_MAIN).Name = nameof(RnD.Model.EF.RndvWfIc.IC_SHORT_DESC);
            typeConfig.Property(x => x.IC_SHORT_DESC_COMPUTED).Name = nameof(RnD.Model.EF.RndvWfIc.IC_SHORT_DESC) + "_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = nameof(RnD.Model.EF.RndvWfIc.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = nameof(RnD.Model.EF.RndvWfIc.DESCRIPTION) + "_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = nameof(RnD.Model.EF.RndvWfIc.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = nameof(RnD.Model.EF.RndvWfIc.DSP_TITLE) + "_TRANSLATED";
            // The related RndvWfIis, RndvWfIcAc and RndvWfIcLang are left out, so clients see only
            // this entity's own columns.
            typeConfig.Ignore(x => x.RndvWfIis);
            typeConfig.Ignore(x => x.RndvWfIcAc);
            typeConfig.Ignore(x => x.RndvWfIcLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
