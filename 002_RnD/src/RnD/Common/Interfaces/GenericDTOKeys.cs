namespace RnD.Common.Interfaces
{
    /// <summary>
    /// Base class for a ValueHelp Item. This could be a Translation, Material Type or what have you. This base class makes all items with the right keys
    /// </summary>
    public class GenericDTOKeys
    {
        /// <summary>
        /// The statistical UniqueID for a value help object
        /// </summary>
        public decimal ID { get; set; }

        /// <summary>
        /// The version for a value help object
        /// </summary>
        public decimal Version { get; set; }
    }
}
