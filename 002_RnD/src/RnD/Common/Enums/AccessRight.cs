using System.ComponentModel;
using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Access rights specify what rights a particular user profile or user 
    /// based on a user profile has for objects
    /// </summary>
    [YAXEnumDefaultValue(AccessRight.Undefined)]
    public enum AccessRight
    {
        /// <summary>
        /// Access Right Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Access Right Type Read/Write
        /// </summary>
        [Description("W")]
        Write = 1,
        /// <summary>
        /// Access Right Type Read Only
        /// </summary>
        [Description("R")]
        Read = 2,
        /// <summary>
        /// Access Right Type No Access
        /// </summary>
        [Description("N")]
        NoAccess = 3,
        /// <summary>
        /// No modify: the same value as NoAccess.
        /// </summary>
        [Description("N")]
        NoModify = NoAccess,
        /// <summary>
        /// The owner's right, read/write: the same value as Write (the right a new info profile
        /// gets, and the one the event manager (011) copies onto copied info cards).
        /// </summary>
        [Description("W")]
        Owner = Write,
        /// <summary>
        /// Full access: the same value as Write.
        /// </summary>
        [Description("W")]
        FullAccess = Write,
        /// <summary>
        /// Full control: the same value as Write.
        /// </summary>
        [Description("W")]
        FullControl = Write
    }
}
