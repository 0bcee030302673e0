// Stand-in for the host's DxONET.Helpers and DxONET.Interfaces.IDispatcherHelper: the dispatcher
// helper (runs actions on the application's UI dispatcher), MathHelper (clamp and compare),
// DirectoryHelper and FileHelper (delete without throwing).
using System;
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
        public static void DispatchAsync(Action action, DispatcherPriority priority)
        {
        }

        public void DispatchAsync(Action action, DispatcherPriority priority, bool runNowIfOnDispatcherThread)
        {
        }

        public void DispatchSync(Action action, DispatcherPriority priority)
        {
        }
    }

    public static class MathHelper
    {
        /// <summary>
        /// Gives 0 for any input in this stub, whereas the host's clamp returns value held within
        /// min and max, as does the double overload below.
        /// </summary>
        public static int Clamp(int value, int min, int max)
        {
            return 0;
        }

        public static double Clamp(double value, double min, double max)
        {
            return 0;
        }

        public static bool IsEqualTo(double value, double other, double epsilon)
        {
            return false;
        }
    }

    public class DirectoryHelper : SingletonProviderBase<DirectoryHelper>
    {
        public bool TryDeleteDirectory(string path, bool recursive)
        {
            return false;
        }
    }

    public class FileHelper : SingletonProviderBase<FileHelper>
    {
        public bool TryDeleteFile(string path)
        {
            return false;
        }
    }
}
