namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates the types of objects that have info cards and attributes.
    /// </summary>
    public enum HasInfoCardsAndAttributesImplementations
    {
        /// <summary>
        /// Values start at 1, so a default zero matches no member.
        /// </summary>
        Request = 1,
        Sample = 2,
        Specification = 3,
    }
}
