/*
 * Describes the spreadsheet-cell entity for the OData model. It declares the entity's key, exposes
 * it as an entity set and removes the parent-row navigation and the event-tracking members from
 * the published type. The spreadsheet builder adds it as a related entity.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Enfoque ModelBuilding para PLANTILLA SPREADSHEET (Relaciones Sistema -> Campo -> Hoja -> Columna -> Código)
    /// </summary>
    public class RndvScIiSpreadSheetCell_ModelBuilder : ModelBuilderBase<RndvScIiSpreadSheetCell>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScIiSpreadSheetCell> typeConfig)
        {
            // Each HasKey call adds one more key property, so SS_ID, WS_ID, ROW_ID and ID together
            // form a composite key that identifies a cell.
            typeConfig.HasKey<decimal>(x => x.SS_ID);
            typeConfig.HasKey<decimal>(x => x.WS_ID);
            typeConfig.HasKey<decimal>(x => x.ROW_ID);
            typeConfig.HasKey<decimal>(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvScIiSpreadSheetCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScIiSpreadSheetCell>("RndvScIiSpreadSheetCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScIiSpreadSheetCell> typeConfig)
        {
            // Ignored members are left out of the EDM type, so they are not serialized and cannot
            // be used in $select or $filter.
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
