/*
 * Two outcomes with implicit values; Success is 0, the default value.
 */
namespace RnD.Common.Enums
{
    using System;

    [Serializable]
    public enum SynchronizationProgressStatus
    {
        Success,
        Fail
    };
}
