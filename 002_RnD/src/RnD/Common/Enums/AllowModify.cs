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
        InTransition = 3,
        /// <summary>
        /// Modify: the same value as Yes.
        /// </summary>
        [Description("1")]
        Modify = Yes,
        /// <summary>
        /// Modify allowed: the same value as Yes.
        /// </summary>
        [Description("1")]
        ModifyAllowed = Yes,
        /// <summary>
        /// No modify: the same value as No.
        /// </summary>
        [Description("0")]
        NoModify = No,
        /// <summary>
        /// Modify not allowed: the same value as No.
        /// </summary>
        [Description("0")]
        ModifyNotAllowed = No,
        /// <summary>
        /// Read only: the object itself can't be changed.
        /// </summary>
        ReadOnly = 4,
        /// <summary>
        /// The object is read only, its children can be changed.
        /// </summary>
        VisibleChildsModify = 5,
        /// <summary>
        /// Shown only.
        /// </summary>
        Visible = 6,
        /// <summary>
        /// Taken over from the parent object.
        /// </summary>
        Inherit = 7,
        /// <summary>
        /// Specification and enquiry states (020, 009, 004) that no other member names.
        /// </summary>
        CurrentVersion = 8,
        FullSpecType = 9,
        Frame = 10,
        Indirect = 11,
        ModifyFrame = 12,
        ModifySpecification = 13
    }
}
