/*
 * Describes how RndvFmLyDetails appears in an OData EDM model by overriding the ModelBuilderBase
 * hooks. It sets a four-part composite key and an entity set named after the CLR type. In the
 * property list, raw fields are hidden and their _STR counterparts take over the raw names.
 * Navigation and history fields are dropped.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFmLyDetails_ModelBuilder : ModelBuilderBase<RndvFmLyDetails>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFmLyDetails> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so these four calls form the
            // composite key RQ, LY, LY_VERSION, SEQ, and a row is addressed only by all four
            // values together.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.LY);
            typeConfig.HasKey(x => x.LY_VERSION);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvFmLyDetails> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The set name comes from the type name, so it is "RndvFmLyDetails"; renaming the
            // class changes the set name clients use.
            return builder.EntitySet<RndvFmLyDetails>(typeof(RndvFmLyDetails).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFmLyDetails> typeConfig)
        {
            // Each raw property is ignored before its _STR twin is renamed to the raw name, so the
            // model carries one property per name and clients see the string form under the
            // original name, for example DSP_TP_STR appears as DSP_TP.
            typeConfig.Ignore(x => x.DSP_TP);
            typeConfig.Property(x => x.DSP_TP_STR).Name = nameof(RndvFmLyDetails.DSP_TP);
            typeConfig.Ignore(x => x.COL_ALIGNMENT_HEADER);
            typeConfig.Property(x => x.COL_ALIGNMENT_HEADER_STR).Name = nameof(RndvFmLyDetails.COL_ALIGNMENT_HEADER);
            typeConfig.Ignore(x => x.COL_ALIGNMENT);
            typeConfig.Property(x => x.COL_ALIGNMENT_STR).Name = nameof(RndvFmLyDetails.COL_ALIGNMENT);
            typeConfig.Ignore(x => x.COL_HIDDEN);
            typeConfig.Property(x => x.COL_HIDDEN_STR).Name = nameof(RndvFmLyDetails.COL_HIDDEN);
            typeConfig.Ignore(x => x.COL_PROTECTED);
            typeConfig.Property(x => x.COL_PROTECTED_STR).Name = nameof(RndvFmLyDetails.COL_PROTECTED);
            typeConfig.Ignore(x => x.COL_FROZEN);
            typeConfig.Property(x => x.COL_FROZEN_STR).Name = nameof(RndvFmLyDetails.COL_FROZEN);
            typeConfig.Ignore(x => x.COL_RESIZABLE);
            typeConfig.Property(x => x.COL_RESIZABLE_STR).Name = nameof(RndvFmLyDetails.COL_RESIZABLE);
            typeConfig.Ignore(x => x.COL_FILTER);
            typeConfig.Property(x => x.COL_FILTER_STR).Name = nameof(RndvFmLyDetails.COL_FILTER);
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = nameof(RndvFmLyDetails.LOG_HS);
            typeConfig.Ignore(x => x.DISP_TITLE);
            // DISP_TITLE is served from DISP_TITLE_MAIN the same way, while DISP_TITLE_COMPUTED is
            // exposed under DISP_TITLE_TRANSLATED, a name matching no CLR property.
            typeConfig.Property(x => x.DISP_TITLE_MAIN).Name = nameof(RndvFmLyDetails.DISP_TITLE);
            typeConfig.Property(x => x.DISP_TITLE_COMPUTED).Name = "DISP_TITLE_TRANSLATED";
            // The navigation properties to RndvFmLy, RndvRq and RndvFmLyDetailsLang are left out
            // of this entity type.
            typeConfig.Ignore(x => x.RndvFmLy);
            typeConfig.Ignore(x => x.RndvRq);
            typeConfig.Ignore(x => x.RndvFmLyDetailsLang);
            // History fields (EnableHistory, TR_SEQ, EV_SEQ, WHAT, WHAT_DESCRIPTION) are kept out
            // of the model.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
