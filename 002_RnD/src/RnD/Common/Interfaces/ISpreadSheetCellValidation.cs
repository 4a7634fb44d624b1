/*
 * Validation rule for a spreadsheet cell: null allowance, comparer, data type, FROM/TO range,
 * message and title templates, button display and type, all held as text.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace RnD.Common.Interfaces
{
    public interface ISpreadSheetCellValidation
    {
        /// <summary>
        /// Identified like ISpreadSheetCell, by non-nullable SS_ID, WS_ID, ID and ROW_ID.
        /// </summary>
        decimal SS_ID { get; set; }
        decimal WS_ID { get; set; }
        decimal ID { get; set; }
        string ALLOW_NULLS { get; set; }
        string COMPARER_TYPE { get; set; }
        string DATA_TYPE { get; set; }
        string FROM { get; set; }
        string TO { get; set; }
        string MESSAGE_TEMPLATE { get; set; }
        string TITLE_TEMPLATE { get; set; }
        string SHOW_BUTTON { get; set; }
        string TYPE { get; set; }
        /// <summary>
        /// The row identifier of the ISpreadSheetCellValidation
        /// </summary>
        decimal ROW_ID { get; set; }
    }
}
