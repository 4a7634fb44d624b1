/*
 * Publishes RndvMtCellSpin as an OData entity set of the same name, keyed by MT, VERSION and CELL.
 * It hides only the history and sequence fields that the sibling builders also ignore.
 */
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// RndvMtCellSpin Model Builder Class 
    /// </summary>
    public class RndvMtCellSpin_ModelBuilder : ModelBuilderBase<RndvMtCellSpin>
    {
        #region Methodes
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCellSpin> typeConfig)
        {
            // The key ends at CELL, so the model allows at most one spin row per cell of a given
            // MT and VERSION.
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CELL);
        }

        protected override EntitySetConfiguration<RndvMtCellSpin> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCellSpin>("RndvMtCellSpin");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtCellSpin> typeConfig)
        {
            // Internal system parameters
            typeConfig.Ignore(x => x.EnableHistory);
            // These are the same five internal fields removed in the other builders, so no entity
            // here serializes or accepts them.
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        #endregion
    }
}
