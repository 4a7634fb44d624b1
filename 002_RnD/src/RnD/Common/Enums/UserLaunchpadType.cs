using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Enum containing all supported launchpad types
    /// </summary>
    [Serializable]
    public enum UserLaunchpadType
    {
        /// <summary>
        /// Assigned to users
        /// </summary>
        Assigned = 0,

        /// <summary>
        /// Personal, user defined via launchpad config
        /// </summary>
        Personal = 1
    }
}
