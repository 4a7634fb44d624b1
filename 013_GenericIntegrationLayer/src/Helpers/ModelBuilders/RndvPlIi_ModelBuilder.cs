/*
 * Registers the RndvPlIi entity as the set "RndvPlIi" with a five-part key and reshapes its
 * exposed properties. Several members are hidden, and string or main/computed counterparts take
 * over their names. Other members are left out entirely. Building it also builds the spreadsheet
 * set and, through that, the cell set on the same builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPlIi_ModelBuilder : ModelBuilderBase<RndvPlIi>
    {
        #region Implementation of ModelBuilderBase

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlIi> typeConfig)
        {
            // PL, IC, ICNODE, II and IINODE together form the key; the spreadsheet builder repeats
            // these five and adds ID.
            typeConfig.HasKey(x => x.PL);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvPlIi> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlIi>("RndvPlIi");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlIi> typeConfig)
        {
            // Each pair hides a member and exposes its _STR counterpart under the hidden member's
            // name, so clients see IS_PROTECTED in its string form. The rename relies on the
            // original being ignored, because two properties with the same name would clash in the
            // model.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = "MANDATORY";
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = "DSP_TP";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
            // These members are split in two: the _MAIN value takes the original name, and the
            // _COMPUTED value gets a _TRANSLATED suffix. For example, II_SHORT_DESC_COMPUTED
            // appears as II_SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.II_SHORT_DESC);
            typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
            typeConfig.Property(x => x.II_SHORT_DESC_COMPUTED).Name = "II_SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.IIVALUE);
            typeConfig.Property(x => x.IIVALUE_MAIN).Name = "IIVALUE";
            typeConfig.Property(x => x.IIVALUE_COMPUTED).Name = "IIVALUE_TRANSLATED";
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            // From here on, members are removed from the model with no substitute exposed under
            // their names.
            typeConfig.Ignore(x => x.RndvPlIiAc);
            typeConfig.Ignore(x => x.RndvPlIc);
            typeConfig.Ignore(x => x.RndvPlIiLang);
            typeConfig.Ignore(x => x.RndvPl);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.LOOK_UP_PTR_IE);
            typeConfig.Ignore(x => x.WHY);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvPlIiSpreadSheet_ModelBuilder().BuildModel(builder);
        }

        #endregion
    }
}
