namespace RnD.Common.Enums
{
    /// <summary>
    /// Indicates the type of the <see cref="Ifaces.Equipment.IEuipmentProperty"/>
    /// </summary>
    public enum EquipmentPropertyType ///Only two options exist in realitz
    {
        /// <summary>
        /// Used when a property could not be resolved
        /// </summary>
        Undefined = 0,
        /// <summary>
        /// Property of type normal value
        /// </summary>
        Value = 1,
        /// <summary>
        /// Property of type DateTime
        /// </summary>
        DateTime = 2
    }
}
