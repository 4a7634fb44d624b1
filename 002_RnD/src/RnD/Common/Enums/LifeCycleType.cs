/*
 * Each Description is a readable label for the object kind, and members count from 0 in
 * declaration order, so STD_CO is 0, STD_RQ is 14 and STD_PL is 16.
 */
using System.ComponentModel;

namespace RnD.Common.Enums
{
    /// <summary>
    /// Enumerates the types of business objects that are controlling their lifecycle by lifecycle objects.
    /// </summary>
    public enum LifeCycleType
    {
        [Description("Configurational")]     STD_CO,
        [Description("Sample")]               STD_SC,
        [Description("Parameter Group")]     STD_PG,
        [Description("Parameter")]           STD_PA,
        [Description("Method")]              STD_ME,
        [Description("Info Card")]      STD_IC,
        [Description("Info Field")]      STD_II,
        [Description("Equipment")]          STD_EQ,
        [Description("Chart")]          STD_CH,
        [Description("Specification")]       STD_SP,
        [Description("User Management")]         STD_UM,
        [Description("Workspace")]          STD_WP,
        [Description("Workflow")]        STD_WF,
        [Description("Worksheet")]          STD_WS,
        [Description("Request")]            STD_RQ,
        /// <summary>
        /// Scheduler is the only member named without the STD_ prefix.
        /// </summary>
        [Description("Scheduler")]        SCH,
        [Description("Plate")]              STD_PL
    }

}
