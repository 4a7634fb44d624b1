using YAXLib;

namespace RnD.Common.Enums
{
    /// <summary>
    /// The access right type
    /// </summary>
    [YAXEnumDefaultValue(AccessRightType.UserProfile)]
    public enum AccessRightType
    {
        /// <summary>
        /// User profile
        /// </summary>
        UserProfile = 0,

        /// <summary>
        /// User
        /// </summary>
        User = 1
    }
}
