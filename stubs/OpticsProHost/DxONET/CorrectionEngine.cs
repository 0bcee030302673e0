// Stand-in for the host's DxONET.CorrectionEngine parts the plug-in names: the correction
// settings service (passed through to processing sources) and ColorSpace, an opened ICC profile
// with its validity and profile class.
using System;

using DxONET.CorrectionEngine.Interfaces.Color;

namespace DxONET.CorrectionEngine.Settings.Interfaces
{
    /// <summary>
    /// The host's store of per-image correction settings; the plug-in only passes it on.
    /// </summary>
    public interface ICorrectionSettingsService
    {
    }
}

namespace DxONET.CorrectionEngine.Interfaces.Color
{
    public enum ProfileClass
    {
        LinkClass
    }
}

namespace DxONET.CorrectionEngine.Color
{
    public sealed class ColorSpace : IDisposable
    {
        public ColorSpace(string iccProfilePath)
        {
        }

        public bool IsValid { get; private set; }

        public ProfileClass Class { get; private set; }

        public void Dispose()
        {
        }
    }
}
