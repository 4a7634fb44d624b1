/*
 * Names three reconstitution results; an unset value reads as CanReconstitute, numbered 0.
 */
namespace RnD.Common.Enums
{
    using System;

    [Serializable]
    public enum ReconstitutionType
    {
        CanReconstitute = 0,
        NoReconstitutionComponentPresent = 1,
        NotEnoughReconstitutionComponent = 2
    }
}
