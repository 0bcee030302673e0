/*
 * Serves the print item's thumbnail as the print bitmap, with no separate processing. Both
 * thumbnail bitmap and status changes are forwarded as BitmapChanged. A refresh is requested on
 * RequestProcess and whenever no bitmap is ready yet. Rotation combines the user's rotation with
 * the thumbnail's through RotationHelper. The provider owns the thumbnail: Dispose detaches the
 * handlers and disposes it.
 */
using System;
using System.Diagnostics.CodeAnalysis;

using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.Interfaces.Thumbnail;
using DxONET.UI;

using System.Windows.Media.Imaging;

namespace LandeZa.OpticsPro.Export.Print.BitmapProviders
{
    public class PrintPreviewBitmapProvider : IPrintBitmapProvider
    {
        #region Constructors

        /// <summary>
        /// A null thumbnail is reported as NullReferenceException rather than an argument error.
        /// The thumbnail gets high priority before the handlers are attached.
        /// </summary>
        public PrintPreviewBitmapProvider(IPrintItem printItem)
        {
            if (printItem == null)
                throw new ArgumentNullException("printItem");

            this.printItem = printItem;

            thumbnail = this.printItem.GetThumbnail();

            if (thumbnail == null)
                throw new NullReferenceException("thumbnail");

            thumbnail.Priority = ProcessingServicePriority.High;

            RegisterEvents();
        }

        #endregion

        #region Internals

        void RegisterEvents()
        {
            thumbnail.BitmapChanged += OnThumbnailBitmapChanged;
            thumbnail.BitmapStatusChanged += OnThumbnailBitmapChanged;
        }

        void UnRegisterEvents()
        {
            thumbnail.BitmapChanged -= OnThumbnailBitmapChanged;
            thumbnail.BitmapStatusChanged -= OnThumbnailBitmapChanged;
        }

        readonly IPrintItem printItem;
        readonly IThumbnail thumbnail;

        #endregion

        #region IPrintBitmapProvider Implementation

        public event Action<IPrintBitmapProvider> BitmapChanged;
        public ImageRotation Rotation
        {
            get { return RotationHelper.Instance.ComputeDisplayRotation(printItem.UserRotation, thumbnail.Rotation); }
        }

        /// <summary>
        /// Size, resolution and colour settings are ignored; only a thumbnail refresh is requested.
        /// </summary>
        public void RequestProcess(double widthDiu, double heightDiu, int resolution, IColorManagementSettings colorSettings)
        {
            thumbnail.RequestThumbnailRefresh();
        }

        [SuppressMessage("Microsoft.Security", "CA2000:Dispose objects before losing scope", Justification = "We should not dispose bitmap, since it will allready be disposed")]
        public BitmapSource GetBitmap()
        {
            var result = thumbnail.ThumbnailBitmap;
            if (result == null)
            {
                thumbnail.RequestThumbnailRefresh();
            }

            return result;
        }

        #endregion

        #region IDisposable Implementation
        public void Dispose()
        {
            UnRegisterEvents();
            thumbnail.Dispose();
        }
        #endregion

        #region Event Observers

        /// <summary>
        /// Both thumbnail events share this handler. The thumbnail argument is dropped, and
        /// listeners receive this provider.
        /// </summary>
        void OnThumbnailBitmapChanged(IThumbnail t)
        {
            if (BitmapChanged != null)
                BitmapChanged(this);
        }

        #endregion
    }
}
