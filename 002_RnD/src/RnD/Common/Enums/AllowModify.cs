using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Flag, specifying whether a particular transition is allowed (transition action will be executed)when result has a particular status
    /// </summary>
    [YAXEnumDefaultValue(AllowModify.Undefined)]    
    public enum AllowModify
    {
        /// <summary>
        /// Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// No
        /// </summary>
        [Description("0")]
        No = 1,
        /// <summary>
        /// Yes
        /// </summary>
        [Description("1")]
        Yes = 2,
        /// <summary>
        /// IN Transition
        /// </summary>
        [Description("#")]
        InTransition = 3
    }
}
