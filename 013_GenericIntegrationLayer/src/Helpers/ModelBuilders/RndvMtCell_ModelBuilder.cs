/*
 * Describes RndvMtCell to an OData model, then adds its related cell types to the same model. Most
 * of IgnoreProperties swaps a typed member for its string twin: the typed one is dropped and the
 * string one is published under the typed one's name, so clients see the usual names holding
 * string values.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMtCell_ModelBuilder : ModelBuilderBase<RndvMtCell>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCell> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CELL);
        }
        protected override EntitySetConfiguration<RndvMtCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCell>(nameof(RndvMtCell));
        }
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtCell> typeConfig)
        {
            // Pattern, using CELL_TP: it is ignored, then CELL_TP_STR is published as CELL_TP.
            // Without the Ignore, both members would carry the name CELL_TP in the model.
            typeConfig.Ignore(x => x.CELL_TP);
            typeConfig.Property(x => x.CELL_TP_STR).Name = nameof(RndvMtCell.CELL_TP);
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = nameof(RndvMtCell.IS_PROTECTED);
            typeConfig.Ignore(x => x.MANDATORY);
            typeConfig.Property(x => x.MANDATORY_STR).Name = nameof(RndvMtCell.MANDATORY);
            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = nameof(RndvMtCell.HIDDEN);
            typeConfig.Ignore(x => x.INPUT_TP);
            typeConfig.Property(x => x.INPUT_TP_STR).Name = nameof(RndvMtCell.INPUT_TP);
            typeConfig.Ignore(x => x.DEF_VAL_TP);
            typeConfig.Property(x => x.DEF_VAL_TP_STR).Name = nameof(RndvMtCell.DEF_VAL_TP);
            typeConfig.Ignore(x => x.SAVE_TP);
            typeConfig.Property(x => x.SAVE_TP_STR).Name = nameof(RndvMtCell.SAVE_TP);
            typeConfig.Ignore(x => x.LOOK_UP_PTR_MTCELL);
            typeConfig.Property(x => x.LOOK_UP_PTR_MTCELL_STR).Name = nameof(RndvMtCell.LOOK_UP_PTR_MTCELL);
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = nameof(RndvMtCell.COMMENT_REQUIRED);
            // DSP_TITLE and VALUE_S are split in two. The MAIN member takes the original name. The
            // COMPUTED member is published under a literal name with a _TRANSLATED suffix, which a
            // member rename will not update.
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = nameof(RndvMtCell.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            typeConfig.Ignore(x => x.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_MAIN).Name = nameof(RndvMtCell.VALUE_S);
            typeConfig.Property(x => x.VALUE_S_COMPUTED).Name = "VALUE_S_TRANSLATED";
            // The remaining members are dropped with no replacement, so they appear in the model
            // under no name.
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvMtCellLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Each related builder is given the same ODataModelBuilder, so its entity set lands in
            // the one model being built.
            new RndvMtCellSql_ModelBuilder().BuildModel(builder);
            new RndvMtCellSpreadSheet_ModelBuilder().BuildModel(builder);
            new RndvMtCellSpin_ModelBuilder().BuildModel(builder);
        }
    }
}
