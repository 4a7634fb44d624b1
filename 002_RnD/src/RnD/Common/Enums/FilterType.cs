using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Define the type of filter, either we define the logic of the filter 
    /// ourselves (Custom) or we rely on a standard filter provided by a third 
    /// party and has a corresponding class definition in this solution.
    /// </summary>
    public enum FilterType
    {
        /// <summary>
        /// The stored code is a single letter, "C" or "S". Undefined carries an empty Description.
        /// </summary>
        [Description("")]
        Undefined = 0,
        [Description("C")]
        Custom = 1,
        [Description("S")]
        Standard = 2,
    }
}
