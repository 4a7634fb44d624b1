/*
 * Adapts a log4net logger to the product's ILog interface. Each member forwards to the log4net
 * member of mLogger with the same name, so level checks and formatting happen in log4net.
 */
using System;

namespace LorriVio.Logger
{
    /// <summary>
    /// ILog written through a log4net logger of the same name.
    /// </summary>
    internal class Log4NetLog : ILog
    {
        private readonly log4net.ILog mLogger;

        /// <summary>
        /// aLogger is not checked, so a null logger only fails with a NullReferenceException at the
        /// first logging call.
        /// </summary>
        internal Log4NetLog(log4net.ILog aLogger)
        {
            mLogger = aLogger;
        }

        public bool IsInfoEnabled => mLogger.IsInfoEnabled;

        public void Debug(object message) => mLogger.Debug(message);
        public void Debug(object message, Exception exception) => mLogger.Debug(message, exception);
        /// <summary>
        /// The args array is handed on as it is, so the format string is only expanded by log4net.
        /// </summary>
        public void DebugFormat(string format, params object[] args) => mLogger.DebugFormat(format, args);

        public void Info(object message) => mLogger.Info(message);
        public void Info(object message, Exception exception) => mLogger.Info(message, exception);
        public void InfoFormat(string format, params object[] args) => mLogger.InfoFormat(format, args);

        public void Warn(object message) => mLogger.Warn(message);
        public void Warn(object message, Exception exception) => mLogger.Warn(message, exception);
        public void WarnFormat(string format, params object[] args) => mLogger.WarnFormat(format, args);

        public void Error(object message) => mLogger.Error(message);
        public void Error(object message, Exception exception) => mLogger.Error(message, exception);
        public void ErrorFormat(string format, params object[] args) => mLogger.ErrorFormat(format, args);
    }
}
