/*
 * Names the reconstitution choice; Undefined, with value 0, is the default value.
 */
using System;

namespace RnD.Common.Enums
{
    [Serializable]
    public enum ReconstitutionOption
    {
        Undefined = 0,
        Add = 1,
        UseAvailable = 2
    }
}
