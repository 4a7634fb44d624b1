/*
 * Cell storage contracts for spreadsheets. The plain form holds position identifiers, styling,
 * editor, formula, link and value, mostly as strings, with nullable numeric sizes. The generic
 * form adds auditing through IAuditable and a navigation property to a row type constrained to
 * ISpreadSheetRow.
 */
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using RnD.Common.History;
using Telerik.Web.Spreadsheet;

namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Contract for a spreadsheet cell (to be used for all versions of spreadsheets)
    /// </summary>
    public interface ISpreadSheetCell
    {
        /// <summary>
        /// SS_ID, WS_ID, ID and ROW_ID are non-nullable decimals, so every cell must carry all
        /// four.
        /// </summary>
        decimal SS_ID { get; set; }
        decimal WS_ID { get; set; }
        decimal ID { get; set; }
        string BACKGROUND { get; set; }
        /// <summary>
        /// BOLD, ITALIC, UNDERLINE, ENABLE and WRAP are typed as string rather than bool.
        /// </summary>
        string BOLD { get; set; }
        /// <summary>
        /// Each border size is nullable, so one side can be left unset while the others are given.
        /// </summary>
        decimal? BORDER_BOTTOM_SIZE { get; set; }
        string BORDER_BOTTOM_COLOR { get; set; }
        decimal? BORDER_LEFT_SIZE { get; set; }
        string BORDER_LEFT_COLOR { get; set; }
        decimal? BORDER_TOP_SIZE { get; set; }
        string BORDER_TOP_COLOR { get; set; }
        decimal? BORDER_RIGHT_SIZE { get; set; }
        string BORDER_RIGHT_COLOR { get; set; }
        string COLOR { get; set; }
        string EDITOR { get; set; }
        string ENABLE { get; set; }
        string FONT { get; set; }
        decimal? FONT_SIZE { get; set; }
        string FORMAT { get; set; }
        string FORMULA { get; set; }
        string ITALIC { get; set; }
        string LINK { get; set; }
        string TEXT_ALIGN { get; set; }
        string UNDERLINE { get; set; }
        string VALUE { get; set; }
        decimal ROW_ID { get; set; }
        string VERTICAL_ALIGN { get; set; }
        string WRAP { get; set; }
    }

    /// <summary>
    /// TRow must implement ISpreadSheetRow, which ties each audited cell to a specific row type.
    /// </summary>
    public interface ISpreadSheetCell<TRow> : ISpreadSheetCell, IAuditable where TRow : ISpreadSheetRow
    {
        TRow RndvSpreadSheetRow { get; set; }
    }
}
