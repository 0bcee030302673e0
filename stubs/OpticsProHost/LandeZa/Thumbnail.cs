// Stand-in for the host's LandeZa.OpticsPro.Interfaces.Thumbnail: a small preview bitmap of an
// item, produced in the background and announced through events.
using System;
using System.Windows.Media.Imaging;

using LandeZa.OpticsPro.Interfaces.Processing;

namespace LandeZa.OpticsPro.Interfaces.Thumbnail
{
    public interface IThumbnail : IDisposable
    {
        event Action<IThumbnail> BitmapChanged;

        event Action<IThumbnail> BitmapStatusChanged;

        ProcessingServicePriority Priority { get; set; }

        /// <summary>
        /// The rotation of the thumbnail's source (from EXIF).
        /// </summary>
        ImageRotation Rotation { get; }

        /// <summary>
        /// The bitmap, or null until it is made.
        /// </summary>
        BitmapSource ThumbnailBitmap { get; }

        void RequestThumbnailRefresh();
    }
}
