/*
 * Names three pricing modes, numbered 0 to 2; Standard is the default value.
 */
using System;

namespace RnD.Common.Enums
{
    [Serializable]
    public enum PriceBehaviour
    {
        Standard = 0,
        Ladder = 1,
        Entry = 2
    }
}
