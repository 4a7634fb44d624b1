namespace RnD.Common.Enums
{
    /// <summary>
    /// Material refresh types.
    /// </summary>
    public enum MaterialRefreshPossibility
    {
        /// <summary>
        /// Values follow declaration order, with IsUpdatable at zero.
        /// </summary>
        IsUpdatable,
        IsSameUpdatable,
        IsSameNotUpdatable
    }
}
