namespace RnD.Common.Enums
{
    using RnD.Common.Attributes;

    /// <summary>
    /// Defines the different types of manipulations that could be made to an object.
    /// </summary>
    public enum ModifyFlag
    {
        /// <summary>
        /// All values are negative, from -1 to -9, so they cannot clash with zero or positive
        /// numbers; None is -9, not zero.
        /// </summary>
        Update = -1,
        Insert = -2,
        Delete = -3,
        Create = -4,
        InsertWithNodes = -5,
        InsertNodesAndCreateAttributes = -6,
        InsertAndCreateAttributes = -7,
        Assignment = -8,
        None = -9
    }
}
