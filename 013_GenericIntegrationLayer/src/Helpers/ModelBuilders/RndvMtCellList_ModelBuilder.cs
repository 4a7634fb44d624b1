/*
 * Configures RndvMtCellList for the OData model: a five-part composite key, an entity set of the
 * same name, and a property list in which SELECTED and VALUE_S are swapped for their string and
 * main/computed variants.
 */
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// RndvMtCellList Model Builder Class 
    /// </summary>
    public class RndvMtCellList_ModelBuilder : ModelBuilderBase<RndvMtCellList>
    {
        #region Methodes
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCellList> typeConfig)
        {
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CELL);
            // INDEX_X and INDEX_Y extend the key past CELL, so one cell can hold many list entries
            // told apart by their two indexes.
            typeConfig.HasKey(x => x.INDEX_X);
            typeConfig.HasKey(x => x.INDEX_Y);
        }

        protected override EntitySetConfiguration<RndvMtCellList> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCellList>("RndvMtCellList");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtCellList> typeConfig)
        {
            // SELECTED is removed before SELECTED_STR is renamed to it, so clients get the string
            // form under the original name. VALUE_S follows the same pattern and adds a
            // VALUE_S_TRANSLATED variant.
            typeConfig.Ignore(x => x.SELECTED);
            var val = typeConfig.Property(x => x.SELECTED_STR);
            val.Name = "SELECTED";

            typeConfig.Ignore(x => x.VALUE_S);
            val = typeConfig.Property(x => x.VALUE_S_MAIN);
            val.Name = "VALUE_S";
            val = typeConfig.Property(x => x.VALUE_S_COMPUTED);
            val.Name = "VALUE_S_TRANSLATED";

            // The language navigation is hidden, so translated rows cannot be expanded from this
            // set.
            typeConfig.Ignore(x => x.RndvMtCellListLang);


            //Internal system parameters
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
        #endregion
    }
}
