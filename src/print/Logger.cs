/*
 * Appends one timestamped line per call to the day's log file, log\yyyyMMdd.log beside the
 * assembly. Writing is serialised with a lock; a failure to write is swallowed so that logging
 * never breaks a print or payment job.
 */
using System;
using System.IO;
using System.Text;

namespace Print
{
    /// <summary>
    /// 日志
    /// </summary>
    public static class Logger
    {
        private static readonly object locker = new object();

        /// <summary>
        /// 写一行日志
        /// </summary>
        /// <param name="message">日志内容</param>
        public static void WriteLine(string message)
        {
            try
            {
                string dir = Path.Combine(print.Print.AssemblyDirectory, "log");
                string file = Path.Combine(dir, DateTime.Now.ToString("yyyyMMdd") + ".log");
                lock (locker)
                {
                    Directory.CreateDirectory(dir);
                    File.AppendAllText(file, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " " + message + Environment.NewLine, Encoding.UTF8);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}
