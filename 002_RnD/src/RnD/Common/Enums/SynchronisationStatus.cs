using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// The Description text is the stored status code, and Undefined maps to the empty string.
    /// </summary>
    public enum SynchronisationStatus
    {
        [Description("")]
        Undefined = 0,
        [Description("Sync")]
        SynchronisationNeeded = 1,
        [Description("NoSync")]
        UpToDate = 2,
        [Description("CantSync")]
        CantSynchronize = 3
    };
}
