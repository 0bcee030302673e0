// Stand-in for the host's DxONET.Logger: named loggers from LoggerManager, written here to
// System.Diagnostics.Trace, and the Log.Helper entry point that modules extend with their own
// logger (e.g. Log.Helper.Print()).
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Globalization;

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
        private readonly ConcurrentDictionary<string, ILogger> loggers = new ConcurrentDictionary<string, ILogger>();

        public ILogger GetLogger(string name)
        {
            return loggers.GetOrAdd(name ?? string.Empty, n => new TraceLogger(n));
        }

        private sealed class TraceLogger : ILogger
        {
            private readonly string name;

            public TraceLogger(string name)
            {
                this.name = name;
            }

            public void Trace(string format, params object[] args)
            {
                Write("TRACE", null, format, args);
            }

            public void Warn(string format, params object[] args)
            {
                Write("WARN", null, format, args);
            }

            public void Warn(Exception exception, string format, params object[] args)
            {
                Write("WARN", exception, format, args);
            }

            public void Error(Exception exception)
            {
                Write("ERROR", exception, null, null);
            }

            public void Error(string format, params object[] args)
            {
                Write("ERROR", null, format, args);
            }

            public void Error(Exception exception, string format, params object[] args)
            {
                Write("ERROR", exception, format, args);
            }

            private void Write(string level, Exception exception, string format, object[] args)
            {
                string message = format ?? string.Empty;
                if (format != null && args != null && args.Length > 0)
                {
                    try
                    {
                        message = string.Format(CultureInfo.InvariantCulture, format, args);
                    }
                    catch (FormatException)
                    {
                        message = format + " " + string.Join(", ", args);
                    }
                }

                if (exception != null)
                {
                    message = message.Length == 0 ? exception.ToString() : message + ": " + exception;
                }

                System.Diagnostics.Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "{0:O} {1} [{2}] {3}", DateTime.Now, level, name, message));
            }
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
        public static readonly Log Helper = new Log();

        private Log()
        {
        }
    }
}
