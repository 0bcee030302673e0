// Stand-in for the host's LandeZa.OpticsPro output settings: what one processed output file
// should be (format, size, resolution, colour profile, sharpening), as the processing queue
// reads it.
using Dop.Correction.ICC;

namespace LandeZa.OpticsPro.Interfaces.OutputSettings
{
    public enum OutputFormatType
    {
        Jpeg,
        Tiff8,
        Tiff16
    }

    public enum ImageSizeUnit
    {
        Pixel,
        Centimeter,
        Inch
    }

    public enum ImageResolutionUnit
    {
        PixelsPerInch,
        PixelsPerCentimeter
    }

    public enum ImageIccProfile
    {
        sRGB,
        AdobeRGB,
        Custom
    }

    public enum ImageInterpolation
    {
        Bilinear,
        Bicubic,
        LCz3
    }

    [System.Flags]
    public enum ExifFields
    {
        None = 0,
        Orientation = 1,
        Camera = 2,
        Shooting = 4,
        DateTime = 8,
        Gps = 16,
        Copyright = 32,
        All = 0xffffff
    }

    public interface IFileOutputSettings
    {
        string OutputName { get; }

        bool Enabled { get; }

        string DestinationFolder { get; }

        bool DestinationIsOriginalFolder { get; }

        string FullOutputPath { get; }

        OutputFormatType FormatType { get; }

        int JpegQuality { get; }

        bool AllowResampling { get; }

        ImageSizeUnit OutputSizeUnit { get; }

        /// <summary>
        /// Length of the longest edge, in OutputSizeUnit.
        /// </summary>
        int OutputWidth { get; }

        ImageResolutionUnit ResolutionUnit { get; }

        int CustomResolution { get; }

        ImageIccProfile IccProfile { get; }

        string CustomIccProfile { get; }

        RenderingIntent RenderingIntent { get; }

        ExifFields SavedExifFields { get; }

        ImageInterpolation InterpolationType { get; }

        int Sharpness { get; }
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
