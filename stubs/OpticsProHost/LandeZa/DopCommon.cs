// Stand-in for the host's LandeZa.OpticsPro.DopCommon.Helpers.ExifHelper: maps the EXIF
// orientation tag (1-8) to the clockwise rotation that shows the image upright.
using LandeZa.OpticsPro.Interfaces;

namespace LandeZa.OpticsPro.DopCommon.Helpers
{
    public static class ExifHelper
    {
        public static ImageRotation GetRotationFromExif(int exifOrientation)
        {
            return default(ImageRotation);
        }
    }
}
