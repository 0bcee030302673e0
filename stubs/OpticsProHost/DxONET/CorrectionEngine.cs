// Stand-in for the host's DxONET.CorrectionEngine parts the plug-in names: the correction
// settings service (passed through to processing sources) and ColorSpace, which here opens an
// ICC profile file and reads its header: IsValid when the file carries the 'acsp' signature,
// Class from the profile/device class field.
using System;
using System.IO;
using System.Text;

using DxONET.CorrectionEngine.Interfaces.Color;

namespace DxONET.CorrectionEngine.Settings.Interfaces
{
    /// <summary>
    /// The host's store of per-image correction settings; processing reads it, the plug-in only
    /// passes it on.
    /// </summary>
    public interface ICorrectionSettingsService
    {
    }
}

namespace DxONET.CorrectionEngine.Interfaces.Color
{
    public enum ProfileClass
    {
        Unknown,
        InputClass,
        DisplayClass,
        OutputClass,
        LinkClass,
        AbstractClass,
        ColorSpaceClass,
        NamedColorClass
    }
}

namespace DxONET.CorrectionEngine.Color
{
    public sealed class ColorSpace : IDisposable
    {
        private const int HeaderSize = 128;

        public ColorSpace(string iccProfilePath)
        {
            if (string.IsNullOrEmpty(iccProfilePath))
            {
                throw new ArgumentNullException("iccProfilePath");
            }

            FilePath = iccProfilePath;
            Class = ProfileClass.Unknown;

            var header = new byte[HeaderSize];
            using (var stream = new FileStream(iccProfilePath, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                int read = 0;
                while (read < HeaderSize)
                {
                    int n = stream.Read(header, read, HeaderSize - read);
                    if (n == 0)
                    {
                        break;
                    }

                    read += n;
                }

                if (read < HeaderSize)
                {
                    return;
                }

                // Bytes 0-3: profile size (big endian); 12-15: class; 36-39: 'acsp'.
                long declaredSize = ((long)header[0] << 24) | ((long)header[1] << 16) | ((long)header[2] << 8) | header[3];
                string signature = Encoding.ASCII.GetString(header, 36, 4);
                IsValid = signature == "acsp" && declaredSize >= HeaderSize && declaredSize <= stream.Length;
                Class = ToProfileClass(Encoding.ASCII.GetString(header, 12, 4));
            }
        }

        public string FilePath { get; private set; }

        public bool IsValid { get; private set; }

        public ProfileClass Class { get; private set; }

        public void Dispose()
        {
        }

        private static ProfileClass ToProfileClass(string signature)
        {
            switch (signature)
            {
                case "scnr": return ProfileClass.InputClass;
                case "mntr": return ProfileClass.DisplayClass;
                case "prtr": return ProfileClass.OutputClass;
                case "link": return ProfileClass.LinkClass;
                case "abst": return ProfileClass.AbstractClass;
                case "spac": return ProfileClass.ColorSpaceClass;
                case "nmcl": return ProfileClass.NamedColorClass;
                default: return ProfileClass.Unknown;
            }
        }
    }
}
