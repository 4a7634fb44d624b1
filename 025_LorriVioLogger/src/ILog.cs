using System;

namespace LorriVio.Logger
{
    /// <summary>
    /// A named logger of the product. Messages below the level that the configuration enables
    /// are dropped.
    /// </summary>
    public interface ILog
    {
        bool IsInfoEnabled { get; }

        void Debug(object message);
        void Debug(object message, Exception exception);
        void DebugFormat(string format, params object[] args);

        void Info(object message);
        void Info(object message, Exception exception);
        void InfoFormat(string format, params object[] args);

        void Warn(object message);
        void Warn(object message, Exception exception);
        void WarnFormat(string format, params object[] args);

        void Error(object message);
        void Error(object message, Exception exception);
        void ErrorFormat(string format, params object[] args);
    }
}
