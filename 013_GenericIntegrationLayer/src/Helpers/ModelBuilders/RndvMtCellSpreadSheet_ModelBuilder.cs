/*
 * Configures RndvMtCellSpreadSheet with a key of MT, VERSION, CELL and ID. It hides the
 * navigations to RndvSpreadSheet and RndvMtCell and pulls the spreadsheet cell type into the same
 * model.
 */
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// RndvMtCellSpreadSheet Model Builder Class 
    /// </summary>
    public class RndvMtCellSpreadSheet_ModelBuilder : ModelBuilderBase<RndvMtCellSpreadSheet>
    {
        #region Methodes
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCellSpreadSheet> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CELL);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvMtCellSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCellSpreadSheet>("RndvMtCellSpreadSheet");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtCellSpreadSheet> typeConfig)
        {
            // With both navigations ignored, neither the spreadsheet nor the owning cell can be
            // expanded from this set.
            typeConfig.Ignore(x => x.RndvSpreadSheet);
            typeConfig.Ignore(x => x.RndvMtCell);
        }
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Building the cell type here means any model that includes this entity also gets the
            // RndvMtCellSpreadSheetCell entity set, without it being registered separately.
            new RndvMtCellSpreadSheetCell_ModelBuilder().BuildModel(builder);

        }
        #endregion
    }
}
