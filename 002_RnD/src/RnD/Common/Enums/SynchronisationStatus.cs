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
        CantSynchronize = 3,
        /// <summary>
        /// The names 019's synchroniser gives the states: an object (or what it references) must be
        /// transferred; it cannot be; it and all it references are already in the target.
        /// </summary>
        Transferable = SynchronisationNeeded,
        No_Transferability = CantSynchronize,
        More_Than_One_Possibility = UpToDate
    };
}
