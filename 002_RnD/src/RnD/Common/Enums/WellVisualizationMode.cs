using System.ComponentModel;
namespace RnD.Common.Enums
{
    public enum WellVisualizationMode
    {
        /// <summary>
        /// The Descriptions are display and key text; DataEntry contains a space.
        /// </summary>
        [Description("ASSIGNMENT")]
        Assignment,
        [Description("VALIDATION")]
        Validation,
        [Description("DATA ENTRY")]
        DataEntry,
        /// <summary>
        /// The wells show the dose concentration, as a color, or as both.
        /// </summary>
        [Description("DOSE CONCENTRATION")]
        DoseConcentration,
        [Description("COLOR")]
        Color,
        [Description("COLOR DOSE")]
        Color_Dose
    }
}
