/*
 * Names creation timing options: on study creation or by manual assignment.
 */
using System;

namespace RnD.Common.Enums
{
    [Serializable]
    public enum SdCreateScPg
    {
        Undefined = 0,
        OnStudyCreation = 1,
        ManualAssignment = 2,
    }
}
