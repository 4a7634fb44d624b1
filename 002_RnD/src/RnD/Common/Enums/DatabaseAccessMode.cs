using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// The database access modes available in client enquiry mode.
    /// </summary>
    public enum DatabaseAccessMode
    {
        /// <summary>
        /// If false, then system objects are hidden and read-only. End-user objects are read-only unless modification is
        /// explicitly switched on as required.
        /// (System objects are considered to be those below the second level of system hierarchy,
        /// i.e. SystemObject\User Defined\[User Defined Entity]\*)
        /// </summary>
        [Description("F")]
        ConfigurationalObjectsUserAccess,
        /// <summary>
        /// If true then styem objects are hidden and read-only. End-user objects are read-only unless modification
        /// is explicitly switched on as required.
        /// </summary>
        [Description("T")]
        ConfigurationalObjectsFullReadAccess,
        /// <summary>
        /// The modes in which the event manager (011) opens its sessions.
        /// </summary>
        ReadWrite,
        Entity,
        SaveChanges,
        /// <summary>
        /// The mode the sample initializer (012) opens its factory in.
        /// </summary>
        InMove,
        /// <summary>
        /// No access mode: the session is only looked up to be disposed.
        /// </summary>
        None,
        /// <summary>
        /// The mode the unit of work (010) opens its session in.
        /// </summary>
        User
    }
}
