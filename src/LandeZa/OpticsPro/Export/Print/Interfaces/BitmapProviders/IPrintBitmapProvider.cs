/*
 * Renders one image for printing on request and raises BitmapChanged, passing itself, so a single
 * handler can serve many providers and then call GetBitmap.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders
{
    using System;
    using System.Windows.Media.Imaging;
    using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
    using LandeZa.OpticsPro.Interfaces;

    /// <summary>
    /// Defines the interface that must be implemented to provide
    /// the Bitmap that will be printed.
    /// </summary>
    public interface IPrintBitmapProvider : IDisposable
    {
        /// <summary>
        /// Indicates that a bitmap is ready or that the previous ready bitmap
        /// is not valid anymore.
        /// </summary>
        event Action<IPrintBitmapProvider> BitmapChanged;

        /// <summary>
        /// Gets the selected rotation that must be applied to image.
        /// </summary>
        ImageRotation Rotation { get; }

        /// <summary>
        /// Requests the provides to start the proccessing of the bitmap.
        /// </summary>
        /// <param name="widthDiu">
        /// The width of the cell where the image will be printed. Value expressed in DIU units (1DIU = 1/96 inch).
        /// </param>
        /// <param name="heightDiu">
        /// The height of the cell where the image will be printed. Value expressed in DIU units (1DIU = 1/96 inch).
        /// </param>
        /// <param name="resolutionDpi">
        /// The resolution of the image that must be printed.
        /// </param>
        /// <param name="colorSettings">
        /// The settings related to color management.
        /// </param>
        void RequestProcess(double widthDiu, double heightDiu, int resolutionDpi, IColorManagementSettings colorSettings);

        /// <summary>
        /// Returns a bitmap that can be used with the Thumbnail component.
        /// </summary>
        /// <returns>
        /// An instance of type <see cref="BitmapSource"/> containing the bitmap.
        /// Null indicates that no image is available (error with the processing, not yet processed or cancellation)
        /// </returns>
        BitmapSource GetBitmap();
    }
}
