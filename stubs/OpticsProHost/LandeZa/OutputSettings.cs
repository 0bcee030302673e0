// Stand-in for the host's LandeZa.OpticsPro output settings: what one processed output file
// should be (format, size, resolution, colour profile, sharpening), as the processing queue
// reads it.
using Dop.Correction.ICC;

namespace LandeZa.OpticsPro.Interfaces.OutputSettings
{
    public enum OutputFormatType
    {
        Tiff8
    }

    public enum ImageSizeUnit
    {
        Pixel
    }

    public enum ImageResolutionUnit
    {
        PixelsPerInch
    }

    public enum ImageIccProfile
    {
        sRGB,
        Custom
    }

    public enum ImageInterpolation
    {
        LCz3
    }

    [System.Flags]
    public enum ExifFields
    {
    }

    public interface IFileOutputSettings
    {
        string FullOutputPath { get; }
    }
}

namespace LandeZa.OpticsPro.OutputSettings
{
    using LandeZa.OpticsPro.Interfaces.OutputSettings;

    public class FileOutputSettings : IFileOutputSettings
    {
        public string OutputName { get; set; }

        public bool Enabled { get; set; }

        public string DestinationFolder { get; set; }

        public bool DestinationIsOriginalFolder { get; set; }

        public string FullOutputPath { get; set; }

        public OutputFormatType FormatType { get; set; }

        public int JpegQuality { get; set; }

        public bool AllowResampling { get; set; }

        public ImageSizeUnit OutputSizeUnit { get; set; }

        public int OutputWidth { get; set; }

        public ImageResolutionUnit ResolutionUnit { get; set; }

        public int CustomResolution { get; set; }

        public ImageIccProfile IccProfile { get; set; }

        public string CustomIccProfile { get; set; }

        public RenderingIntent RenderingIntent { get; set; }

        public ExifFields SavedExifFields { get; set; }

        public ImageInterpolation InterpolationType { get; set; }

        public int Sharpness { get; set; }
    }
}
