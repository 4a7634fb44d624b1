using System.ComponentModel;

namespace RnD.Common.Enums
{


    /// <summary>
    /// Lists the template types of attribute layouts.
    /// </summary>
    public enum LayoutAttributes
    {
        /// <summary>
        /// Descriptions are the template codes stored for each layout kind; Material shares its
        /// code with the material-attribute column type.
        /// </summary>
        [Description("ANY_TP")]
        Any,
        [Description("SC_TP")]
        Sample,
        [Description("ME_TP")]
        Method,
        [Description("WELL")]
        Well,
        [Description("MAAU_VTP")]
        Material      
    }
}
