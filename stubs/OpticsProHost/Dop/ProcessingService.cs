// Stand-in for the host's processing queue (the develop/export engine behind
// LandeZa.OpticsPro.Interfaces.Processing.IProcessingService). The real engine develops RAW files
// with the user's corrections; this one decodes the image file with the WPF codecs, turns it
// upright (EXIF orientation, then the user's rotation), scales its longest edge to the requested
// pixel size, converts it to the custom ICC profile when one is asked for, and writes it as TIFF
// (8 or 16 bit) or JPEG at the requested resolution. Sharpening and the rendering intent are not
// applied (WPF's colour conversion has no intent). Items run one at a time, highest priority
// first, on a background thread.
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Media;
using System.Windows.Media.Imaging;

using DxONET.Logger;

using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.OutputSettings;
using LandeZa.OpticsPro.Interfaces.Processing;

namespace Dop.Processing
{
    [Export(typeof(IProcessingService))]
    [Export(typeof(IProcessingServiceStatistics))]
    [PartCreationPolicy(CreationPolicy.Shared)]
    public sealed class ProcessingService : IProcessingService, IProcessingServiceStatistics
    {
        private readonly object sync = new object();
        private readonly List<QueuedItem> queue = new List<QueuedItem>();
        private readonly ILogger logger = LoggerManager.Instance.GetLogger("Processing");
        private Thread worker;
        private long sequence;
        private int processedCount;
        private TimeSpan totalProcessingTime;

        public int ProcessedCount
        {
            get { return processedCount; }
        }

        public TimeSpan AverageProcessingTime
        {
            get
            {
                lock (sync)
                {
                    return processedCount == 0 ? TimeSpan.Zero : TimeSpan.FromTicks(totalProcessingTime.Ticks / processedCount);
                }
            }
        }

        public void AddItemToQueue(INotifiableProcessingItem item, ProcessingServicePriority priority)
        {
            if (item == null)
            {
                throw new ArgumentNullException("item");
            }

            // Told first, so the worker's later statuses cannot be overtaken by this one.
            item.NotifyStatus(ProcessingItemStatus.Queued);
            lock (sync)
            {
                queue.Add(new QueuedItem(item, priority, sequence++));
                if (worker == null)
                {
                    worker = new Thread(Run) { IsBackground = true, Name = "ProcessingService" };
                    worker.SetApartmentState(ApartmentState.STA);
                    worker.Start();
                }

                Monitor.PulseAll(sync);
            }
        }

        /// <summary>
        /// The items still waiting in the queue.
        /// </summary>
        public IEnumerable<T> GetItems<T>() where T : IProcessingItem
        {
            lock (sync)
            {
                return queue.Select(q => q.Item).OfType<T>().ToList();
            }
        }

        /// <summary>
        /// Takes waiting items out of the queue; they end Aborted. An item already being
        /// processed finishes.
        /// </summary>
        public void RemoveItemsFromQueue(IEnumerable<IProcessingItem> items)
        {
            if (items == null)
            {
                return;
            }

            var removed = new List<INotifiableProcessingItem>();
            lock (sync)
            {
                foreach (var item in items.ToList())
                {
                    var queued = queue.FirstOrDefault(q => ReferenceEquals(q.Item, item));
                    if (queued != null)
                    {
                        queue.Remove(queued);
                        removed.Add(queued.Item);
                    }
                }
            }

            foreach (var item in removed)
            {
                item.NotifyStatus(ProcessingItemStatus.Aborted);
            }
        }

        private void Run()
        {
            while (true)
            {
                QueuedItem next;
                lock (sync)
                {
                    while (queue.Count == 0)
                    {
                        Monitor.Wait(sync);
                    }

                    next = queue.OrderByDescending(q => q.Priority).ThenBy(q => q.Sequence).First();
                    queue.Remove(next);
                }

                Process(next.Item);
            }
        }

        private void Process(INotifiableProcessingItem item)
        {
            var watch = Stopwatch.StartNew();
            item.NotifyStatus(ProcessingItemStatus.Processing);
            try
            {
                foreach (var output in item.OutputSettings.Where(o => o.Enabled))
                {
                    WriteOutput(item.ProcessingSource, output);
                }

                lock (sync)
                {
                    processedCount++;
                    totalProcessingTime += watch.Elapsed;
                }

                item.NotifyStatus(ProcessingItemStatus.Processed);
            }
            catch (Exception e)
            {
                logger.Error(e, "Could not process {0}", item.ProcessingSource.Name);
                item.NotifyError(e);
                item.NotifyStatus(ProcessingItemStatus.Failed);
            }
        }

        private static void WriteOutput(IProcessingSource source, IFileOutputSettings output)
        {
            var sourcePath = source.FilePath;
            if (string.IsNullOrEmpty(sourcePath) || !File.Exists(sourcePath))
            {
                throw new FileNotFoundException("The image file does not exist", sourcePath);
            }

            var outputPath = GetOutputPath(sourcePath, output);
            var decoder = BitmapDecoder.Create(new Uri(Path.GetFullPath(sourcePath)), BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad);
            BitmapFrame frame = decoder.Frames[0];
            BitmapSource image = frame;

            // Upright: the file's own orientation, then the user's rotation.
            int quarterTurns = (ImageFiles.ReadExifQuarterTurns(frame) + ((int)source.DopItem.Rotation / 90)) % 4;
            if (quarterTurns != 0)
            {
                image = new TransformedBitmap(image, new RotateTransform(90 * quarterTurns));
            }

            // Longest edge to the requested pixel size.
            if (output.AllowResampling && output.OutputSizeUnit == ImageSizeUnit.Pixel && output.OutputWidth > 0)
            {
                double scale = (double)output.OutputWidth / Math.Max(image.PixelWidth, image.PixelHeight);
                if (Math.Abs(scale - 1.0) > 1e-6)
                {
                    image = new TransformedBitmap(image, new ScaleTransform(scale, scale));
                }
            }

            var format = output.FormatType == OutputFormatType.Tiff16 ? PixelFormats.Rgb48 : PixelFormats.Bgr24;
            if (output.IccProfile == ImageIccProfile.Custom && !string.IsNullOrEmpty(output.CustomIccProfile))
            {
                var sourceContext = frame.ColorContexts != null && frame.ColorContexts.Count > 0
                    ? frame.ColorContexts[0]
                    : new ColorContext(PixelFormats.Bgra32);
                var destinationContext = new ColorContext(new Uri(Path.GetFullPath(output.CustomIccProfile)));
                image = new ColorConvertedBitmap(new FormatConvertedBitmap(image, PixelFormats.Bgra32, null, 0), sourceContext, destinationContext, format);
            }
            else if (image.Format != format)
            {
                image = new FormatConvertedBitmap(image, format, null, 0);
            }

            // Stored at the requested resolution.
            double dpi = output.CustomResolution > 0 ? output.CustomResolution : 300;
            if (output.ResolutionUnit == ImageResolutionUnit.PixelsPerCentimeter)
            {
                dpi *= 2.54;
            }

            int stride = (image.PixelWidth * image.Format.BitsPerPixel + 7) / 8;
            var pixels = new byte[stride * image.PixelHeight];
            image.CopyPixels(pixels, stride, 0);
            var result = BitmapSource.Create(image.PixelWidth, image.PixelHeight, dpi, dpi, image.Format, null, pixels, stride);

            BitmapEncoder encoder;
            if (output.FormatType == OutputFormatType.Jpeg)
            {
                encoder = new JpegBitmapEncoder { QualityLevel = Math.Max(1, Math.Min(100, output.JpegQuality)) };
            }
            else
            {
                encoder = new TiffBitmapEncoder { Compression = TiffCompressOption.None };
            }

            encoder.Frames.Add(BitmapFrame.Create(result));
            var folder = Path.GetDirectoryName(outputPath);
            if (!string.IsNullOrEmpty(folder))
            {
                Directory.CreateDirectory(folder);
            }

            using (var stream = new FileStream(outputPath, FileMode.Create, FileAccess.Write, FileShare.None))
            {
                encoder.Save(stream);
            }
        }

        private static string GetOutputPath(string sourcePath, IFileOutputSettings output)
        {
            if (!string.IsNullOrEmpty(output.FullOutputPath))
            {
                return output.FullOutputPath;
            }

            var folder = output.DestinationIsOriginalFolder || string.IsNullOrEmpty(output.DestinationFolder)
                ? Path.GetDirectoryName(Path.GetFullPath(sourcePath))
                : output.DestinationFolder;
            var extension = output.FormatType == OutputFormatType.Jpeg ? ".jpg" : ".tif";
            var name = Path.GetFileNameWithoutExtension(sourcePath) + (string.IsNullOrEmpty(output.OutputName) ? string.Empty : "_" + output.OutputName);
            return Path.Combine(folder, name + extension);
        }

        private sealed class QueuedItem
        {
            public QueuedItem(INotifiableProcessingItem item, ProcessingServicePriority priority, long sequence)
            {
                Item = item;
                Priority = priority;
                Sequence = sequence;
            }

            public INotifiableProcessingItem Item { get; private set; }

            public ProcessingServicePriority Priority { get; private set; }

            public long Sequence { get; private set; }
        }
    }

    /// <summary>
    /// Reads the EXIF orientation of a decoded frame.
    /// </summary>
    internal static class ImageFiles
    {
        public static int ReadExifQuarterTurns(BitmapFrame frame)
        {
            try
            {
                var metadata = frame.Metadata as BitmapMetadata;
                if (metadata == null || !metadata.ContainsQuery("System.Photo.Orientation"))
                {
                    return 0;
                }

                var value = metadata.GetQuery("System.Photo.Orientation");
                if (value == null)
                {
                    return 0;
                }

                var rotation = LandeZa.OpticsPro.DopCommon.Helpers.ExifHelper.GetRotationFromExif(Convert.ToInt32(value));
                return (int)rotation / 90;
            }
            catch (NotSupportedException)
            {
                return 0;
            }
            catch (InvalidOperationException)
            {
                return 0;
            }
        }
    }
}
