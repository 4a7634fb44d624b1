using System;
using System.Configuration;

namespace LorriVio.Logger
{
    /// <summary>
    /// Hands out the product's loggers. Logging is set up once, from the program's "log4net"
    /// configuration section when it has one, else to the console.
    /// </summary>
    public static class LogManager
    {
        /// <summary>The appSettings key that turns advanced (method entry/exit) logging on.</summary>
        public const string AdvancedLoggingSetting = "AdvancedLogging";

        private static readonly object sLock = new object();
        private static bool sConfigured;

        public static ILog GetLogger(Type aType)
        {
            Configure();
            return new Log4NetLog(log4net.LogManager.GetLogger(typeof(LogManager).Assembly, aType));
        }

        public static ILog GetLogger(string aName)
        {
            Configure();
            return new Log4NetLog(log4net.LogManager.GetLogger(typeof(LogManager).Assembly, aName));
        }

        /// <summary>
        /// The AdvancedLogging appSetting as a Boolean; Nothing when it is missing or not a
        /// Boolean.
        /// </summary>
        public static bool? IsAdvancedLoggingTurnedOn()
        {
            bool lValue;
            if (bool.TryParse(ConfigurationManager.AppSettings[AdvancedLoggingSetting], out lValue))
            {
                return lValue;
            }
            return null;
        }

        private static void Configure()
        {
            lock (sLock)
            {
                if (sConfigured)
                {
                    return;
                }
                sConfigured = true;
                var lRepository = log4net.LogManager.GetRepository(typeof(LogManager).Assembly);
                if (ConfigurationManager.GetSection("log4net") != null)
                {
                    log4net.Config.XmlConfigurator.Configure(lRepository);
                }
                else
                {
                    log4net.Config.BasicConfigurator.Configure(lRepository);
                }
            }
        }
    }
}
