using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Undefined is 0 so a default value means no rule was chosen.
    /// </summary>
    [Serializable]
    public enum ScCreatePg
    {
        Undefined = 0,
        /// <summary>
        /// The scripting API's default: no creation rule is forced, so the template's own rule applies.
        /// </summary>
        NormalCreation = Undefined,
        OnSampleCreation = 1,
        WhenInfoAvailable = 2,
        ManualAssignment = 3,
        /// <summary>
        /// The creation preference the integration layer (014) passes when it creates a sample; no rule of the business layer tests for it.
        /// </summary>
        RaiseError = 4,
    }
}
