// Stand-in for the host's LandeZa.OpticsPro.DopCommon.Helpers.ExifHelper: maps the EXIF
// orientation tag (1-8) to the clockwise rotation that shows the image upright (mirrored
// orientations map to the rotation of their unmirrored pair).
using LandeZa.OpticsPro.Interfaces;

namespace LandeZa.OpticsPro.DopCommon.Helpers
{
    public static class ExifHelper
    {
        public static ImageRotation GetRotationFromExif(int exifOrientation)
        {
            switch (exifOrientation)
            {
                case 3:
                case 4:
                    return ImageRotation.Rotate180;
                case 5:
                case 6:
                    return ImageRotation.Rotate90;
                case 7:
                case 8:
                    return ImageRotation.Rotate270;
                default:
                    return ImageRotation.None;
            }
        }
    }
}
