using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Defines the type of attributes.
    /// </summary>
    public enum FormulationAttributeType
    {
        /// <summary>
        /// This enum has no Undefined member, so default(FormulationAttributeType) is
        /// Specification. Descriptions are the names of attribute sets, not single-letter codes.
        /// </summary>
        [Description("Attributes")]
        Specification = 0,

        [Description("BoMAttributes")]
        BillOfMaterial = 1,
        Attribute = 2,
        SubRecipeAttribute = 3
    }
}
