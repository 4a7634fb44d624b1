using RnD.Common.Enums;

using System.Collections.Generic;

namespace RnD.Common.CustomFunctions
{
    /// <summary>
    /// A Custom Functions interface
    /// </summary>
    public interface IBaseCustomFunction
    {
        /// <summary>
        /// An short description for function
        /// </summary>
        string ShortDescription { get; }

        /// <summary>
        /// Gets the Custom Function Type which means 
        ///The name (type) of objects from which the function can be referenced
        /// </summary>
        /// <value>
        /// A string containing the Custom Function type
        /// </value>
        IEnumerable<CustomFunctionType> CustomFunctionType { get; }
    }
}
