using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// When the samples or parameter groups of a created object are entered; the descriptions are
    /// the stored preference values that EnumConverter reads.
    /// </summary>
    public enum LayoutEntry
    {
        [Description("ON SAMPLE CREATION")]
        Sample_Creation,
        [Description("ON REQUEST CREATION")]
        Request_Creation,
        [Description("ON WORKSHEET CREATION")]
        Worksheet_Creation,
        [Description("ON PLATE CREATION")]
        Plate_Creation,
        [Description("WHEN INFO AVAILABLE")]
        When_Info_Available,
        [Description("MANUAL ASSIGNMENT")]
        Manual_Assignment
    }
}
