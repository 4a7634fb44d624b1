/*
 * Exposes RndvMtCellEqTp as an OData entity set of the same name, keyed by MT, VERSION, CELL and
 * EQ_TP together. It overrides no property hook, so no property is hidden or renamed here.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// RndvMtCellEqTp Model Builder Class 
    /// </summary>
    public class RndvMtCellEqTp_ModelBuilder : ModelBuilderBase<RndvMtCellEqTp>
    {
        #region Methodes
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCellEqTp> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CELL);
            typeConfig.HasKey(x => x.EQ_TP);
        }

        protected override EntitySetConfiguration<RndvMtCellEqTp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCellEqTp>("RndvMtCellEqTp");
        }
        #endregion
    }
}
