/*
 * Configures RndvMtCellSpreadSheetCell for the OData model with a six-part composite key and an
 * entity set of the same name. It removes the row navigation and the internal history fields.
 * RndvMtCellSpreadSheet_ModelBuilder registers it as a related entity.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// RndvMtCellSpreadSheetCell Model Builder Class 
    /// </summary>
    public class RndvMtCellSpreadSheetCell_ModelBuilder : ModelBuilderBase<RndvMtCellSpreadSheetCell>
    {
        #region Methodes
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCellSpreadSheetCell> typeConfig)
        {
            // All six properties form one key, MT, VERSION, SS_ID, WS_ID, ROW_ID and ID, and every
            // one must be supplied to address a single cell.
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvMtCellSpreadSheetCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCellSpreadSheetCell>("RndvMtCellSpreadSheetCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtCellSpreadSheetCell> typeConfig)
        {
            // Dropping the RndvSpreadSheetRow navigation keeps the parent row out of the model and
            // out of $expand.
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);

            // Internal system parameters
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
        #endregion
    }
}
