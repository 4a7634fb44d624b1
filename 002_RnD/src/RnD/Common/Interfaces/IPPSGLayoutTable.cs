namespace RnD.Common.Interfaces
{
    /// <summary>
    /// A base contract applied to both Manual Layout table kind of entities which contain Isotope marks
    /// and spreadsheets for the pivot and doesn't contain isotope marks and structured as sheet
    /// </summary>
    public interface IPPSGLayoutTable
    {
        /// <summary>
        /// Layout reference by LY and LY_VERSION.
        /// </summary>
        decimal LY { get; set; }
        decimal LY_VERSION { get; set; }
    }
}
