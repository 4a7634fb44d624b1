namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Read-only here; IHasUnitAndFormat declares a settable Format separately.
    /// </summary>
    public interface IEntityWithFormat : IEntity
    {
        /// <summary>
        /// Contains an optionally set string that is to be used when formatting numbers
        /// This mechanism is used when Units are overridden on InfoCards. This is the case of InfoCardItems (as these are just views on InfoFieldLanguage Data
        /// and having the Unit information residing on these classes allows an easy manipulation of the Unit on the InfoCard level
        /// </summary>
        // ReSharper disable once UnusedMemberInSuper.Global
        string Format { get; }
    }
}
