using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Trigger argument types
    /// Not all need to be used for a specific trigger
    /// </summary>
    [Serializable]
    public enum TriggerComponentDeclarationArgument
    {
        /// <summary>
        /// Values are implicit, so reordering changes the number behind every argument after the
        /// move.
        /// </summary>
        ComponentLevel,
        ComponentDeclarationInfoField,
        Format,
        CalculationDate,
        CrossContaminationInfoField,
        MayContainColumn
    }
}
