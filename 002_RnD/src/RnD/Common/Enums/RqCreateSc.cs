using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Undefined is 0 so a default value means no rule was chosen.
    /// </summary>
    [Serializable]
    public enum RqCreateSc
    {
        Undefined = 0,
        OnRequestCreation = 1,
        WhenInfoAvailable = 2,
        ManualAssignment = 3,
    }
}
