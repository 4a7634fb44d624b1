/*
 * Defines the two root configuration sections. RnDSuiteConfigSection gathers the glossary sync,
 * message dispatcher, timed events, formula workbench, integration and solver groups as child
 * elements. EXFNConfigSection gathers the authorization token settings and the call command list.
 * Each property casts the element built for its attribute name, so that name must match the
 * element name in the configuration file.
 */
using System.Configuration;
using RnD.Common.Configuration.Sections.GlossarySync;
using RnD.Common.Configuration.Sections.MessageDispatcher;
using RnD.Common.Configuration.Sections.TimedEvents;
using RnD.Common.Configuration.Sections.FormulaWorkbench;
using RnD.Common.Configuration.Sections.Integration;
using RnD.Common.Configuration.Sections.Solver;
using RnD.Common.Configuration.Sections.CallCommands;

namespace RnD.Common.Configuration.Sections
{
    public class RnDSuiteConfigSection : ConfigurationSection
    {
        [ConfigurationProperty("glossarySync", IsDefaultCollection = true)]
        public GlossarySyncConfigSection GlossarySync => (GlossarySyncConfigSection)this["glossarySync"];

        [ConfigurationProperty("messageDispatcher", IsDefaultCollection = true)]
        public MessageDispatcherConfigSection MessageDispatcher => (MessageDispatcherConfigSection)this["messageDispatcher"];

        [ConfigurationProperty("timedEvents", IsDefaultCollection = true)]
        public TimedEventsSection TimedEvents => (TimedEventsSection)this["timedEvents"];

        [ConfigurationProperty("formulaWorkbench")]
        public FormulaWorkbenchConfigSection FormulaWorkbench => (FormulaWorkbenchConfigSection)this["formulaWorkbench"];

        [ConfigurationProperty("integration")]
        public IntegrationConfigSection Integration => (IntegrationConfigSection)this["integration"];

        [ConfigurationProperty("solver")]
        public SolverConfigSection Solver => (SolverConfigSection)this["solver"];
    }

    /// <summary>
    /// This is read separately from RnDSuiteConfigSection, under its own section name.
    /// </summary>
    public class EXFNConfigSection : ConfigurationSection
    {
        [ConfigurationProperty("authorization", IsDefaultCollection = true)]
        public AuthorizationSection Authorization => (AuthorizationSection)this["authorization"];

        /// <summary>
        /// Commands appear under a callCommands element and are keyed by type.
        /// </summary>
        [ConfigurationProperty("callCommands", IsDefaultCollection = true)]
        public CommandElementCollection CallCommands => (CommandElementCollection)this["callCommands"];
    }
}
