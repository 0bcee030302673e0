namespace LandeZa.OpticsPro.Export.Print.Service
{
    using System;

    using LandeZa.OpticsPro.DopCommon.Helpers;
    using LandeZa.OpticsPro.Export.Print.Interfaces;
    using LandeZa.OpticsPro.Interfaces;
    using LandeZa.OpticsPro.Interfaces.Metadata;
    using LandeZa.OpticsPro.Interfaces.OutputSettings;
    using LandeZa.OpticsPro.Interfaces.Processing;

    using global::Dop.Export.Common;
    using global::Dop.Export.Interfaces.ExportStatus;
    using global::Dop.Processing;
    using global::DxONET.CorrectionEngine.Settings.Interfaces;

    using PostSharp.Patterns.Contracts;

    /// <summary>
    /// PrintItem which owns all print parameters for one image
    /// </summary>
    internal class PrintItem : ExportItem, IPrintItem
    {
        #region constants

        /// <summary>
        /// Correction settings service used to create the <code>IProcessingSource</code>
        /// </summary>
        private readonly ICorrectionSettingsService correctionSettingsService;

        /// <summary>
        /// Access to processing statistics i.e. for RAW development ETA calculations
        /// </summary>
        private readonly IProcessingServiceStatistics processingServiceStatistics;

        #endregion constants

        #region fields

        private INotifiableProcessingItem processingItem;

        #endregion fields

        #region constructors

        /// <summary>
        /// Initializes a new instance of the PrintItem class
        /// </summary>
        /// <param name="dopItem">The <code>IDopItem</code> instance wrapped by this <code>PrintItem </code></param>
        /// <param name="exportStatusController">Used to capture the status of the operation</param>
        /// <param name="correctionSettingsService">needed by <code>ProcessingSource</code></param>
        /// <param name="processingServiceStatistics"></param>
        public PrintItem(
            IDopItem dopItem,
            IExportStatusController exportStatusController,
            [NotNull] ICorrectionSettingsService correctionSettingsService,
            [NotNull] IProcessingServiceStatistics processingServiceStatistics)
            : base(dopItem, exportStatusController, correctionSettingsService, processingServiceStatistics)
        {
            this.correctionSettingsService = correctionSettingsService;
            this.processingServiceStatistics = processingServiceStatistics;
        }

        #endregion constructors

        #region events

        public event Action<IPrintItem> ProcessingItemStatusChanged;

        #endregion events

        #region IPrintItem Members

        /// <summary>
        /// Print can work independently from <code>IDOPItem</code> therefore it has its own <code>INotifiableProcessingItem</code>
        /// </summary>
        public INotifiableProcessingItem ProcessingItem
        {
            get
            {
                return this.processingItem;
            }

            private set
            {
                // Assigning a different item subscribes to it without detaching from the previous
                // one, which stays subscribed until it reaches a final status.
                if (value != this.processingItem)
                {
                    this.processingItem = value;
                    this.processingItem.ProcessingItemStatusChanged += this.OnProcessingItemStatusChanged;
                }
            }
        }

        /// <summary>
        /// A method to create the <code>ProcessingItem</code>.
        /// </summary>
        /// <param name="outputSettings">extra output parameters (paper size, format type and color space) selected by the user for this specific item</param>
        /// <returns>An instance of <code>INotifiableProcessingItem</code> that would be used for processing this <code>IPrintItem</code></returns>
        public INotifiableProcessingItem CreateProcessingItem([NotNull] IFileOutputSettings outputSettings)
        {
            // A fresh processing source is built on each call, so calling twice yields a new
            // processing item and a new subscription.
            var processingSource =  new ProcessingSource(this.DopItem, this.correctionSettingsService, this.ExportStatusController);
            // The item gets exactly one output settings entry, the one chosen for this image.
            this.ProcessingItem = new ExportProcessingItem(processingSource, new IFileOutputSettings[] { outputSettings }, this.processingServiceStatistics);
            return this.ProcessingItem;
        }

        /// <summary>
        /// Metadata object holds information about the item as per EXIF or similar structure.
        /// </summary>
        public IDOPMetadata Metadata
        {
            get
            {
                // Returns null when the source carries no metadata; all caption properties below
                // then return null.
                var metadataHolder = this.DopItem.Source as IDopMetadataHolder;
                return metadataHolder == null ? null : metadataHolder.Metadata;
            }
        }

        /// <summary>
        /// gets the current rotation of the item as selected by user
        /// </summary>
        public ImageRotation UserRotation
        {
            get
            {
                return this.DopItem.Rotation;
            }
        }

        /// <summary>
        /// Get rotation as specified by EXIF data
        /// </summary>
        public ImageRotation SourceRotation
        {
            get
            {
                var metadata = this.Metadata;
                if (metadata == null || !metadata.Rotation.HasValue)
                {
                    // Missing metadata or missing EXIF orientation means no rotation is applied.
                    return ImageRotation.None;
                }

                return ExifHelper.GetRotationFromExif((int)metadata.Rotation);
            }
        }

        /// <summary>
        /// The shot date from the image metadata if available
        /// </summary>
        public DateTime? ShotDate
        {
            get
            {
                var metadata = this.Metadata;
                return metadata == null ? (DateTime?)null : metadata.ShotDate;
            }
        }

        /// <summary>
        /// gets the ISO value to be printed.
        /// </summary>
        public int? ISO
        {
            get
            {
                var metadata = this.Metadata;
                return metadata == null ? (int?)null : metadata.ISO;
            }
        }

        /// <summary>
        /// gets the focal length value to be printed.
        /// </summary>
        public double? FocalLength
        {
            get
            {
                var metadata = this.Metadata;
                return metadata == null ? (double?)null : metadata.FocalLength;
            }
        }

        /// <summary>
        /// gets the aperture value to be printed.
        /// </summary>
        public double? Aperture
        {
            get
            {
                var metadata = this.Metadata;
                return metadata == null ? (double?)null : metadata.Aperture;
            }
        }

        /// <summary>
        /// gets the exposure time to be printed.
        /// </summary>
        public double? ExposureTime
        {
            get
            {
                var metadata = this.Metadata;
                return metadata == null ? (double?)null : metadata.ExposureTime;
            }
        }

        #endregion

        #region private methods

        private void OnProcessingItemStatusChanged(IProcessingItem sender, ProcessingItemStatus status)
        {
            this.RaiseProcessingItemStatusChanged();
            // DevelopDone, ExportDone and Discarded are final states; after one of them no more
            // status events are forwarded.
            if (status == ProcessingItemStatus.DevelopDone || status == ProcessingItemStatus.ExportDone
                || status == ProcessingItemStatus.Discarded)
            {
                // The listener is notified before unsubscribing so it still sees the final status.
                sender.ProcessingItemStatusChanged -= this.OnProcessingItemStatusChanged;
            }
        }

        private void RaiseProcessingItemStatusChanged()
        {
            Action<IPrintItem> handler = this.ProcessingItemStatusChanged;
            if (handler != null)
            {
                handler(this);
            }
        }

        #endregion
    }
}
