namespace RnD.Common.Enums
{
    using System;

    /// <summary>
    /// Enum containing all supported queue types
    /// </summary>
    [Serializable]
    public enum QueueType
    {
        /// <summary>
        /// For the requests
        /// </summary>
        Request = 0
    }
}
