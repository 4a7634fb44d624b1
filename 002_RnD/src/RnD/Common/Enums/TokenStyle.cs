/*
 * Four text styles, implicitly numbered 0 to 3; Default is the zero value.
 */
namespace RnD.Common.Enums
{
    using System;

    [Serializable]
    public enum TokenStyle
    {
        Default,
        Bold,
        Italic,
        Underline
    }
}
