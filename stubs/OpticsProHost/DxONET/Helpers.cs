// Stand-in for the host's DxONET.Helpers and DxONET.Interfaces.IDispatcherHelper: the dispatcher
// helper (runs actions on the application's UI dispatcher), MathHelper (clamp and compare),
// DirectoryHelper and FileHelper (delete without throwing).
using System;
using System.IO;
using System.Windows;
using System.Windows.Threading;

using DxONET.Interfaces;

namespace DxONET.Interfaces
{
    public interface IDispatcherHelper
    {
        void DispatchAsync(Action action, DispatcherPriority priority, bool runNowIfOnDispatcherThread);

        void DispatchSync(Action action, DispatcherPriority priority);
    }
}

namespace DxONET.Helpers
{
    public class DispatcherHelper : SingletonProviderBase<DispatcherHelper>, IDispatcherHelper
    {
        /// <summary>
        /// Queues the action on the UI dispatcher.
        /// </summary>
        public static void DispatchAsync(Action action, DispatcherPriority priority)
        {
            Instance.DispatchAsync(action, priority, false);
        }

        public void DispatchAsync(Action action, DispatcherPriority priority, bool runNowIfOnDispatcherThread)
        {
            if (action == null)
            {
                return;
            }

            var dispatcher = GetDispatcher();
            if (runNowIfOnDispatcherThread && dispatcher.CheckAccess())
            {
                action();
                return;
            }

            dispatcher.BeginInvoke(action, priority);
        }

        public void DispatchSync(Action action, DispatcherPriority priority)
        {
            if (action == null)
            {
                return;
            }

            var dispatcher = GetDispatcher();
            if (dispatcher.CheckAccess())
            {
                action();
            }
            else
            {
                dispatcher.Invoke(action, priority);
            }
        }

        private static Dispatcher GetDispatcher()
        {
            var application = Application.Current;
            return application != null ? application.Dispatcher : Dispatcher.CurrentDispatcher;
        }
    }

    public static class MathHelper
    {
        public static int Clamp(int value, int min, int max)
        {
            return value < min ? min : value > max ? max : value;
        }

        public static double Clamp(double value, double min, double max)
        {
            return value < min ? min : value > max ? max : value;
        }

        public static bool IsEqualTo(double value, double other, double epsilon)
        {
            return Math.Abs(value - other) <= epsilon;
        }
    }

    public class DirectoryHelper : SingletonProviderBase<DirectoryHelper>
    {
        /// <summary>
        /// Deletes the directory; returns false instead of throwing when it cannot.
        /// </summary>
        public bool TryDeleteDirectory(string path, bool recursive)
        {
            try
            {
                if (Directory.Exists(path))
                {
                    Directory.Delete(path, recursive);
                }

                return true;
            }
            catch (Exception e)
            {
                Logger.LoggerManager.Instance.GetLogger("Host").Warn(e, "Could not delete the directory {0}", path);
                return false;
            }
        }
    }

    public class FileHelper : SingletonProviderBase<FileHelper>
    {
        /// <summary>
        /// Deletes the file; returns false instead of throwing when it cannot.
        /// </summary>
        public bool TryDeleteFile(string path)
        {
            try
            {
                if (File.Exists(path))
                {
                    File.Delete(path);
                }

                return true;
            }
            catch (Exception e)
            {
                Logger.LoggerManager.Instance.GetLogger("Host").Warn(e, "Could not delete the file {0}", path);
                return false;
            }
        }
    }
}
