using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Type of create sc possibility.
    /// </summary>
    public enum PlCreateSc
    {
        /// <summary>
        /// Undefined is zero, so an unset value means no creation mode was chosen.
        /// </summary>
        Undefined,
        OnPlateCreation,
        WhenInfoAvailable,
        ManualAssignment
    }
}
