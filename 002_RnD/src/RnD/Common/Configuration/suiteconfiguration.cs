/*
 * Fetches the RnD and EXFN root sections by name. GetSection returns null when a name is not
 * declared, and the cast fails if the name maps to another type.
 */
using System.Configuration;
using RnD.Common.Configuration.Sections;

namespace RnD.Common.Configuration
{
    public static class RnDSuiteConfiguration
    {
        public static RnDSuiteConfigSection ReadConfiguration()
        {
            return (RnDSuiteConfigSection)ConfigurationManager.GetSection("RnD");
        }
    }

    public static class EXFNConfiguration
    {
        public static EXFNConfigSection ReadEXFNConfiguration()
        {
            return (EXFNConfigSection)ConfigurationManager.GetSection("EXFN");
        }
    }
}
