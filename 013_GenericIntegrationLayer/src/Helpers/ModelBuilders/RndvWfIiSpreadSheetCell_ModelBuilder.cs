/*
 * Registers RndvWfIiSpreadSheetCell with the OData model as a set of the same name, keyed by
 * SS_ID, WS_ID, ROW_ID and ID. It hides the RndvSpreadSheetRow link and the history fields the
 * other builders hide.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfIiSpreadSheetCell_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfIiSpreadSheetCell>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIiSpreadSheetCell> typeConfig)
        {
            // All four HasKey calls form one composite key, so two cells may share an ID as long
            // as SS_ID, WS_ID or ROW_ID differ.
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RnD.Model.EF.RndvWfIiSpreadSheetCell> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfIiSpreadSheetCell>("RndvWfIiSpreadSheetCell");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIiSpreadSheetCell> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
