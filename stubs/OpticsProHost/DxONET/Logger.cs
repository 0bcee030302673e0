// Stand-in for the host's DxONET.Logger: named loggers from LoggerManager, and the Log.Helper
// entry point that modules extend with their own logger (e.g. Log.Helper.Print()).
using System;

namespace DxONET.Logger
{
    public interface ILogger
    {
        void Trace(string format, params object[] args);

        void Warn(string format, params object[] args);

        void Warn(Exception exception, string format, params object[] args);

        void Error(Exception exception);

        void Error(string format, params object[] args);

        void Error(Exception exception, string format, params object[] args);
    }

    public class LoggerManager : SingletonProviderBase<LoggerManager>
    {
        public ILogger GetLogger(string name)
        {
            return null;
        }
    }
}

namespace DxONET.Logger.Extension
{
    /// <summary>
    /// Entry point that modules extend with their own named loggers.
    /// </summary>
    public sealed class Log
    {
        public static Log Helper { get; private set; }
    }
}
