/*
 * Declares the stored shape of a spreadsheet as entity contracts. A spreadsheet owns worksheets
 * and named values, each worksheet owns column and row records, and each column or row points back
 * to its worksheet. Every child record repeats the parent spreadsheet's SS_ID, and columns and
 * rows also carry WS_ID. The generic variants add the navigation properties, with type parameters
 * that name the concrete types of neighbouring levels.
 */
using System.Collections.Generic;
using RnD.Common.Enums;
namespace RnD.Common.Interfaces
{
    public interface ISpreadSheetColumn
    {
        decimal SS_ID { get; set; }
        decimal WS_ID { get; set; }
        decimal ID { get; set; }
        /// <summary>
        /// Nullable, so a column can exist without a stored width.
        /// </summary>
        decimal? WIDTH { get; set; }
    }
    /// <summary>
    /// The constraint asks only for the worksheet's non-generic contract, so the column type need
    /// not repeat the worksheet's own type parameters.
    /// </summary>
    public interface ISpreadSheetColumn<TSsWs> : ISpreadSheetColumn where TSsWs : ISpreadSheetWorkSheetEntity
    {
        TSsWs RndvSpreadSheetWs { get; set; }
    }
    public interface ISpreadSheetRow
    {
        decimal SS_ID { get; set; }
        decimal WS_ID { get; set; }
        decimal ID { get; set; }
        /// <summary>
        /// Nullable, so a row can exist without a stored height.
        /// </summary>
        decimal? HEIGHT { get; set; }
    }
    public interface ISpreadSheetRow<TSsWs> : ISpreadSheetRow where TSsWs : ISpreadSheetWorkSheetEntity
    {
        TSsWs RndvSpreadSheetWs { get; set; }
    }
    public interface ISpreadSheetName
    {
        decimal SS_ID { get; set; }
        string Name { get; set; }
        string Value { get; set; }
    }
    public interface ISpreadSheetEntity : IHasSequence, IEntity
    {
        decimal ID { get; set; }
        string ACTIVE_SHEET { get; set; }
        decimal? ROWS { get; set; }
        decimal? COLUMNS { get; set; }
        SpreadSheetComponentType? COMP_TP { get; set; }
        string COMP_COL { get; set; }
        decimal? COMP_ID { get; set; }
        string HEADER { get; set; }
        string TARGET_COL { get; set; }
        string DILUTION { get; set; }
        SpreadSheetDilutionType? DILUTION_TP { get; set; }
    }
    /// <summary>
    /// Adds the worksheet and named-value collections to the plain spreadsheet contract.
    /// </summary>
    public interface ISpreadSheetEntity<TSsWs, TSsName> : ISpreadSheetEntity, IHasSequence, IEntity
        where TSsWs : ISpreadSheetWorkSheetEntity
        where TSsName : ISpreadSheetName
    {
        ICollection<TSsWs> RndvSpreadSheetWs { get; set; }
        ICollection<TSsName> RndvSpreadSheetName { get; set; }
    }
    public interface ISpreadSheetWorkSheetEntity
    {
        decimal SS_ID { get; set; }
        decimal ID { get; set; }
        string ACTIVE_CELL { get; set; }
        string NAME { get; set; }
        string SELECTION { get; set; }
        string MERGED_CELLS { get; set; }
        decimal? FROZEN_COLUMNS { get; set; }
        decimal? FROZEN_ROWS { get; set; }
        string SHOW_GRID_LINES { get; set; }
    }
    /// <summary>
    /// The type parameters name the parent spreadsheet and the column and row types. Constraining
    /// them to the non-generic contracts lets these generic interfaces refer to each other without
    /// circular type arguments.
    /// </summary>
    public interface ISpreadSheetWorkSheetEntity<TSs, TCol, TRow> : ISpreadSheetWorkSheetEntity
                        where TSs : ISpreadSheetEntity
                        where TCol : ISpreadSheetColumn
                        where TRow : ISpreadSheetRow
    {
        TSs RndvSpreadSheet { get; set; }
        ICollection<TCol> RndvSpreadSheetCol { get; set; }
        ICollection<TRow> RndvSpreadSheetRow { get; set; }
    }
    public interface ISpreadSheetEntityLink
    {
        decimal ID { get; set; }
    }
    /// <summary>
    /// Lets a linking entity expose its spreadsheet as a navigation property typed by the caller.
    /// </summary>
    public interface ISpreadSheetEntityLink<T> : ISpreadSheetEntityLink
                        where T : ISpreadSheetEntity
    {
        T RndvSpreadSheet { get; set; }
    }
}
