using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Specifies the key types for TaskKey class
    /// </summary>
    [Serializable]
    public enum TaskKeyType
    {
        /// <summary>
        /// Default value
        /// </summary>
        DefaultValue = 0,

        /// <summary>
        /// Keys user name
        /// </summary>
        UserName,

        /// <summary>
        /// Keys status
        /// </summary>
        Status
    }
}
