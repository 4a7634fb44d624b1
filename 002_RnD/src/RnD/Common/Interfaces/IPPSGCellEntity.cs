namespace RnD.Common.Interfaces
{
    /// <summary>
    /// The contract type for PP spreadsheet cells. The implemented interfaces are ISpreadSheetCell which contains all spreadsheet cell properties
    /// and a subset of the IPPSGCellEntity with the properties which don't exist in the generic spreadsheet cells
    /// </summary>
    public interface IPPSGCellEntity
    {
        /// <summary>
        /// Cell fields that generic spreadsheet cells lack; VALUE is numeric, VALUE_S is its text
        /// form.
        /// </summary>
        string COL_TP { get; set; }
        double? VALUE { get; set; }
        string VALUE_S { get; set; }
        decimal LY_SEQ { get; set; }
    }
}
