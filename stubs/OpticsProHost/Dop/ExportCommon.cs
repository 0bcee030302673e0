// Stand-in for the host's Dop.Export.Common: the base export item (wraps a catalogue item, gives
// its name, file and a thumbnail), the processing item an export queues (one source, its output
// settings, a status with a change event and its errors), and the export window description.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Media.Imaging;

using Dop.Export.Interfaces.Control;
using Dop.Export.Interfaces.ExportItem;
using Dop.Export.Interfaces.ExportStatus;

using DxONET.CorrectionEngine.Settings.Interfaces;

using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.OutputSettings;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.Interfaces.Thumbnail;

namespace Dop.Export.Common
{
    public class ExportWindowDescription : IWindowDescription
    {
        public bool CanResize { get; set; }

        public Size MinSize { get; set; }
    }

    public class ExportItem : IExportItem
    {
        public ExportItem(IDopItem dopItem, IExportStatusController exportStatusController,
            ICorrectionSettingsService correctionSettingsService, IProcessingServiceStatistics processingServiceStatistics)
        {
            if (dopItem == null)
            {
                throw new ArgumentNullException("dopItem");
            }

            // The status controller may be null: the legacy print command has none.
            DopItem = dopItem;
            ExportStatusController = exportStatusController;
            CorrectionSettingsService = correctionSettingsService;
            ProcessingServiceStatistics = processingServiceStatistics;
        }

        public IDopItem DopItem { get; private set; }

        public IExportStatusController ExportStatusController { get; private set; }

        protected ICorrectionSettingsService CorrectionSettingsService { get; private set; }

        protected IProcessingServiceStatistics ProcessingServiceStatistics { get; private set; }

        public string Name
        {
            get
            {
                var source = DopItem.Source;
                if (source == null)
                {
                    return string.Empty;
                }

                return !string.IsNullOrEmpty(source.Name) ? source.Name : Path.GetFileNameWithoutExtension(source.FilePath ?? string.Empty);
            }
        }

        /// <summary>
        /// The image file, or null when the item has no source.
        /// </summary>
        public string SourcePath
        {
            get { return DopItem.Source == null ? null : DopItem.Source.FilePath; }
        }

        /// <summary>
        /// A new thumbnail of the source file; the caller disposes it.
        /// </summary>
        public IThumbnail GetThumbnail()
        {
            return new FileThumbnail(SourcePath);
        }
    }

    /// <summary>
    /// The thumbnail of an image file, decoded on a worker thread at 256 pixels wide.
    /// </summary>
    internal sealed class FileThumbnail : IThumbnail
    {
        private const int ThumbnailWidth = 256;

        private readonly string filePath;
        private readonly object sync = new object();
        private BitmapSource bitmap;
        private ImageRotation rotation = ImageRotation.None;
        private ThumbnailStatus status = ThumbnailStatus.None;
        private bool disposed;

        public FileThumbnail(string filePath)
        {
            this.filePath = filePath;
            Priority = ProcessingServicePriority.Normal;
        }

        public event Action<IThumbnail> BitmapChanged;

        public event Action<IThumbnail> BitmapStatusChanged;

        public ProcessingServicePriority Priority { get; set; }

        /// <summary>
        /// The file's EXIF orientation (the bitmap itself is not turned).
        /// </summary>
        public ImageRotation Rotation
        {
            get { return rotation; }
        }

        public ThumbnailStatus Status
        {
            get { return status; }
        }

        public BitmapSource ThumbnailBitmap
        {
            get { return bitmap; }
        }

        public void RequestThumbnailRefresh()
        {
            lock (sync)
            {
                if (disposed || status == ThumbnailStatus.Loading)
                {
                    return;
                }

                status = ThumbnailStatus.Loading;
            }

            RaiseStatusChanged();
            var thread = new Thread(Load) { IsBackground = true, Name = "Thumbnail" };
            thread.Priority = Priority == ProcessingServicePriority.High ? ThreadPriority.AboveNormal : ThreadPriority.Normal;
            thread.Start();
        }

        public void Dispose()
        {
            lock (sync)
            {
                disposed = true;
                bitmap = null;
            }
        }

        private void Load()
        {
            BitmapSource loaded = null;
            var loadedRotation = ImageRotation.None;
            try
            {
                if (!string.IsNullOrEmpty(filePath) && File.Exists(filePath))
                {
                    using (var stream = new FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read))
                    {
                        var decoder = BitmapDecoder.Create(stream, BitmapCreateOptions.DelayCreation, BitmapCacheOption.None);
                        loadedRotation = (ImageRotation)(90 * Dop.Processing.ImageFiles.ReadExifQuarterTurns(decoder.Frames[0]));
                    }

                    var image = new BitmapImage();
                    image.BeginInit();
                    image.CacheOption = BitmapCacheOption.OnLoad;
                    image.DecodePixelWidth = ThumbnailWidth;
                    image.UriSource = new Uri(Path.GetFullPath(filePath));
                    image.EndInit();
                    image.Freeze();
                    loaded = image;
                }
            }
            catch (Exception e)
            {
                DxONET.Logger.LoggerManager.Instance.GetLogger("Host").Warn(e, "Could not make the thumbnail of {0}", filePath);
            }

            lock (sync)
            {
                if (disposed)
                {
                    return;
                }

                bitmap = loaded;
                rotation = loadedRotation;
                status = loaded != null ? ThumbnailStatus.Ready : ThumbnailStatus.Error;
            }

            RaiseStatusChanged();
            var handler = BitmapChanged;
            if (handler != null)
            {
                handler(this);
            }
        }

        private void RaiseStatusChanged()
        {
            var handler = BitmapStatusChanged;
            if (handler != null)
            {
                handler(this);
            }
        }
    }

    /// <summary>
    /// One source processed into the files its output settings describe. The processing queue
    /// moves it through its statuses.
    /// </summary>
    public class ExportProcessingItem : INotifiableProcessingItem
    {
        private readonly object sync = new object();
        private readonly List<Exception> errors = new List<Exception>();
        private readonly IFileOutputSettings[] outputSettings;
        private ProcessingItemStatus status = ProcessingItemStatus.Created;

        public ExportProcessingItem(IProcessingSource processingSource, IFileOutputSettings[] outputSettings, IProcessingServiceStatistics processingServiceStatistics)
        {
            if (processingSource == null)
            {
                throw new ArgumentNullException("processingSource");
            }

            if (outputSettings == null || outputSettings.Length == 0)
            {
                throw new ArgumentException("At least one output is needed", "outputSettings");
            }

            ProcessingSource = processingSource;
            this.outputSettings = outputSettings;
            ProcessingServiceStatistics = processingServiceStatistics;
        }

        public event Action<IProcessingItem, ProcessingItemStatus> ProcessingItemStatusChanged;

        public IProcessingSource ProcessingSource { get; private set; }

        public IProcessingServiceStatistics ProcessingServiceStatistics { get; private set; }

        public IEnumerable<IFileOutputSettings> OutputSettings
        {
            get { return outputSettings; }
        }

        public ProcessingItemStatus Status
        {
            get { return status; }
        }

        public IEnumerable<Exception> Errors
        {
            get
            {
                lock (sync)
                {
                    return errors.ToList();
                }
            }
        }

        public void NotifyStatus(ProcessingItemStatus newStatus)
        {
            lock (sync)
            {
                if (status == newStatus)
                {
                    return;
                }

                status = newStatus;
            }

            var handler = ProcessingItemStatusChanged;
            if (handler != null)
            {
                handler(this, newStatus);
            }
        }

        public void NotifyError(Exception error)
        {
            if (error == null)
            {
                return;
            }

            lock (sync)
            {
                errors.Add(error);
            }
        }
    }
}
