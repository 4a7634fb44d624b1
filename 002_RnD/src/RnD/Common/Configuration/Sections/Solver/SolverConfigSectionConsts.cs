namespace RnD.Common.Configuration.Sections.Solver
{
    /// <summary>
    /// Solver configuration section constants
    /// </summary>
    public static class SolverConfigSectionConsts
    {
        /// <summary>
        /// Solver configuration section name
        /// </summary>
        public const string SolverConfigSection = "solver";

        /// <summary>
        /// Solver configuration collection name
        /// </summary>
        public const string SolverConfigurationCollection = "solverConfigurations";

        /// <summary>
        /// Solver configuration name
        /// </summary>
        public const string SolverConfiguration = "solverConfiguration";

        /// <summary>
        /// Solver parameter collection name
        /// </summary>
        public const string SolverParameterCollection = "parameters";

        /// <summary>
        /// Solver parameter element name
        /// </summary>
        public const string SolverParameterElement = "parameter";

        /// <summary>
        /// Solver configuration name
        /// </summary>
        public const string SolverConfigurationName = "name";

        /// <summary>
        /// Solver parameter name
        /// </summary>
        public const string SolverParameterName = "name";

        /// <summary>
        /// Solver parameter value
        /// </summary>
        public const string SolverParameterValue = "value";       
    }
}
