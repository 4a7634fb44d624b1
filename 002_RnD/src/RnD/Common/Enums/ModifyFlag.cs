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
        None = -9,
        /// <summary>
        /// Parts of a specification or enquiry info card to initialize (020, 004), combined as bit flags.
        /// </summary>
        IpName = 1,
        IpDescription = 2,
        InfoFields = 4,
        Layout = 8,
        ModifyAvp = 16,
        ModifyInfoCards = 32,
        ModifyInfoFields = 64,
        ModifyAttachment = 128,
        All = 255
    }
}
