using System;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Undefined is 0 so a default value means no rule was chosen.
    /// </summary>
    [Serializable]
    public enum RqCreateSc
    {
        Undefined = 0,
        /// <summary>
        /// The scripting API's default: no creation rule is forced, so the template's own rule applies.
        /// </summary>
        NormalCreation = Undefined,
        OnRequestCreation = 1,
        WhenInfoAvailable = 2,
        ManualAssignment = 3,

        // A creation preference the business layer (016) names that has no stored number here.
        /// <summary>
        /// Project Source Code
        /// </summary>
        ProjectSourceCode,
        /// <summary>
        /// The creation preference the integration layer (014) passes when it creates a request; no rule of the business layer tests for it.
        /// </summary>
        RaiseError,
        /// <summary>
        /// The creation preference the formula workbench (009) passes when it creates the request of a new formulation column.
        /// </summary>
        Explore
    }
}
