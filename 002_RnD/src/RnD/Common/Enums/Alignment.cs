using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Alignment of text or values displayed in episodes
    /// </summary>
    public enum Alignment
    {
        /// <summary>
        /// Alignment Undefined
        /// </summary>
        [Description("")]
        Undefined = 0,
        /// <summary>
        /// Alignment - Left
        /// </summary>
        [Description("L")]
        Left = 1,
        /// <summary>
        /// Alignment - Right
        /// </summary>
        [Description("R")]
        Right = 2,
        /// <summary>
        /// Alignment - Center
        /// </summary>
        [Description("C")]
        Center = 3
    }
}
