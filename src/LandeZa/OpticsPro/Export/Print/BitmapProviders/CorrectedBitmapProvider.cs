/*
 * Produces a print bitmap by running the print item through the processing service into a
 * temporary 8-bit TIFF, sized for the requested print area and colour settings, then loading that
 * file as a BitmapFrame. RequestProcess queues the job. The status handler sets processingDone
 * once the job is Aborted, Failed or Processed. GetBitmap blocks on that event, loads the file
 * once under a lock and caches it. Dispose waits for an unfinished job, closes the decoder's
 * stream so the file is released, then deletes the file when the DeleteTempImages setting is on.
 * RequestProcess must run before GetBitmap or Dispose, since both read processingItem.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;

using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
using LandeZa.OpticsPro.Export.Print.Utils;
using LandeZa.OpticsPro.Export.Print.ViewModels;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.OutputSettings;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.OutputSettings;
using DxONET.Extensibility;
using DxONET.Helpers;
using DxONET.Logger.Extension;

using System.Windows.Media.Imaging;

namespace LandeZa.OpticsPro.Export.Print.BitmapProviders
{
    public class CorrectedBitmapProvider : IPrintBitmapProvider
    {
        #region Constructors

        /// <summary>
        /// All three arguments are required; an empty folder is rejected with the same
        /// ArgumentNullException as a null one.
        /// </summary>
        public CorrectedBitmapProvider(IPrintItem printItem, IProcessingService processingService, string sessionPrintFolder)
        {
            if (printItem == null)
                throw new ArgumentNullException("printItem");
            if (processingService == null)
                throw new ArgumentNullException("processingService");
            if (string.IsNullOrEmpty(sessionPrintFolder))
                throw new ArgumentNullException("sessionPrintFolder");

            this.printItem = printItem;
            this.processingService = processingService;
            this.sessionPrintFolder = sessionPrintFolder;
        }

        #endregion

        #region IPrintBitmapProvider Implementation

        public event Action<IPrintBitmapProvider> BitmapChanged;
        public ImageRotation Rotation
        {
            get { return ImageRotation.None; }
        }

        /// <summary>
        /// Sizes are converted from DIU to inches and multiplied by the dpi. For a 4 x 6 inch area
        /// at 300 dpi that gives 1200 x 1800 pixels. The returned processing item is stored for
        /// GetBitmap and Dispose.
        /// </summary>
        public void RequestProcess(double widthDiu, double heightDiu, int resolutionDpi, IColorManagementSettings colorSettings)
        {
            var outputWidthPixels = UnitConverter.ConvertFromDiu(widthDiu, MeasurementUnit.Inches) * resolutionDpi;
            var outputHeightPixels = UnitConverter.ConvertFromDiu(heightDiu, MeasurementUnit.Inches) * resolutionDpi;

            // OutputWidth receives the longer side, rounded up, whatever the orientation: 1799.2
            // becomes 1800.
            var outputWidth = (int)Math.Ceiling(Math.Max(outputWidthPixels, outputHeightPixels));

            var outputSettings = CreateOutputSettings();
            outputSettings.OutputWidth = outputWidth;
            outputSettings.CustomResolution = resolutionDpi;

            // Printer-managed mode always outputs sRGB; any other mode uses the custom profile, its
            // rendering intent and an explicit EXIF field mask.
            if (colorSettings.SelectedColorManagementMode == Interfaces.Models.ColorManagementMode.ManagedByPrinter)
            {
                outputSettings.IccProfile = ImageIccProfile.sRGB;
            }
            else
            {
                outputSettings.IccProfile = ImageIccProfile.Custom;
                outputSettings.CustomIccProfile = colorSettings.CustomProfileFilepath;
                outputSettings.RenderingIntent = colorSettings.CustomRenderingIntent;
                outputSettings.SavedExifFields = (ExifFields)0xfffffe;
            }

            // ensure bicubic interpolation type in order to get an accurate result
            outputSettings.InterpolationType = ImageInterpolation.LCz3;

            // Only now is the job created and queued, so every setting above is in place before
            // processing starts.
            outputSettings.Sharpness = colorSettings.Sharpness;
            processingItem = StartProcessCorrectedBitmap(outputSettings);
        }

        [SuppressMessage("Microsoft.Security", "CA2000:Dispose objects before losing scope", Justification = "We should not dispose bitmap, since it will allready be disposed")]
        public BitmapSource GetBitmap()
        {
            if (isDisposed)
                return null;

            if (bitmap == null)
            {
                lock (bitmapProcessLock)
                {
                    if (bitmap == null)
                    {
                        // Block until processing is finished
                        processingDone.Wait();

                        if (processingItem.Status != ProcessingItemStatus.Processed)
                        {
                            Log.Helper.Print().Error("Unable to process image '{0}'", processingItem.ProcessingSource.Name);
                            foreach (var exception in processingItem.Errors)
                            {
                                Log.Helper.Print().Error(exception, "Errors: '{0}'", processingItem.ProcessingSource.Name);
                            }

                            return null;
                        }

                        // The first output setting is the one built by CreateOutputSettings, whose
                        // path is a random file name in the session folder.
                        var outputFilePath = processingItem.OutputSettings.ElementAt(0).FullOutputPath;
                        bitmap = LoadCorrectedBitmap(outputFilePath);
                    }
                }
            }

            return bitmap;
        }

        /// <summary>
        /// Makes up to 10 delete attempts and sleeps 200 ms after each failure, so it gives up
        /// after about 2 seconds. Nothing is deleted when DeleteTempImages is off.
        /// </summary>
        void DeleteProcessedFile()
        {
            var outputFilePath = processingItem.OutputSettings.ElementAt(0).FullOutputPath;

            if (!string.IsNullOrEmpty(outputFilePath) && DeleteTempImages)
            {
                const int maxCountAttempt = 10;
                const int delayBetweenAttempts = 200;

                for (var attempt = 0; attempt < maxCountAttempt; attempt++)
                {
                    if (FileHelper.Instance.TryDeleteFile(outputFilePath))
                        break;

                    Thread.Sleep(delayBetweenAttempts);
                }
            }
        }

        #endregion

        #region IDisposable Implementation

        /// <summary>
        /// A job that is already Aborted, Failed or Processed sets the event so any thread blocked
        /// in GetBitmap wakes up. Otherwise Dispose blocks until the status handler signals the end
        /// of the job.
        /// </summary>
        public void Dispose()
        {
            isDisposed = true;

            switch (processingItem.Status)
            {
                case ProcessingItemStatus.Aborted:
                case ProcessingItemStatus.Failed:
                case ProcessingItemStatus.Processed:
                    processingDone.Set();
                    break;
                default:
                    processingDone.Wait();
                    break;
            }

            // The decoder stream is closed before the file is deleted, so the delete is not
            // blocked by an open handle.
            CloseDecoderStream();

            bitmap = null;
            DeleteProcessedFile();
        }

        /// <summary>
        /// Does nothing when no bitmap was loaded. The cast holds because bitmap is only ever
        /// assigned from BitmapFrame.Create. CloseStream is a non-public decoder method reached by
        /// reflection; if it is not found, an exception is thrown and Dispose stops before the file
        /// is deleted.
        /// </summary>
        void CloseDecoderStream()
        {
            if (bitmap == null)
                return;

            var frame = (BitmapFrame)bitmap;
            var decoder = frame.Decoder;

            var decoderType     = decoder.GetType();
            var closeStreamInfo = decoderType.GetMethod("CloseStream", BindingFlags.Instance | BindingFlags.NonPublic);
            if (closeStreamInfo == null)
            {
                throw new Exception("Unable to release image resources");
            }

            closeStreamInfo.Invoke(decoder, null);
        }

        #endregion

        #region Internals

        #region Create output settings

        /// <summary>
        /// The status handler is attached before the item is queued, so a status change that
        /// happens quickly is not missed. The job is queued at high priority.
        /// </summary>
        INotifiableProcessingItem StartProcessCorrectedBitmap(IFileOutputSettings outputSettings)
        {
            var currentItem = printItem.CreateProcessingItem(outputSettings);
            currentItem.ProcessingItemStatusChanged += OnProcessingItemStatusChanged;
            processingService.AddItemToQueue(currentItem, ProcessingServicePriority.High);
            return currentItem;
        }

        /// <summary>
        /// The sRGB profile set here is a default that RequestProcess overwrites to match the
        /// colour mode. Each call builds a fresh random file name, so every request writes its own
        /// file.
        /// </summary>
        FileOutputSettings CreateOutputSettings()
        {
            return new FileOutputSettings
            {
                OutputName = "Print",
                Enabled = true,
                DestinationFolder = string.Empty,
                DestinationIsOriginalFolder = true,
                FullOutputPath = Path.Combine(sessionPrintFolder, Path.GetRandomFileName()),
                FormatType = OutputFormatType.Tiff8,
                JpegQuality = 100,
                AllowResampling = true,
                OutputSizeUnit = ImageSizeUnit.Pixel,
                ResolutionUnit = ImageResolutionUnit.PixelsPerInch,
                IccProfile = ImageIccProfile.sRGB,
            };
        }

        #endregion

        #region CreateBitmap by loading file

        /// <summary>
        /// Two full collections with a finalizer wait in between free memory before a large image
        /// is decoded. Out-of-memory errors are rethrown as a plain Exception that wraps the
        /// original. Any other failure is logged and gives null.
        /// </summary>
        BitmapSource LoadCorrectedBitmap(string imageFilepath)
        {
            try
            {
                GC.Collect();
                GC.WaitForPendingFinalizers();
                GC.Collect();

                return BitmapFrame.Create(new Uri(imageFilepath), BitmapCreateOptions.None, BitmapCacheOption.Default);
            }
            catch (OutOfMemoryException ex)
            {
                throw new Exception(ex.Message, ex);
            }
            catch (Exception ex)
            {
                Log.Helper.Print().Error(ex, "Unable to load image '{0}'", imageFilepath);
                return null;
            }
        }

        #endregion

        #region Process notification

        /// <summary>
        /// Only terminal statuses matter: the handler detaches itself so it fires once and then
        /// releases every waiter. Intermediate statuses are ignored.
        /// </summary>
        void OnProcessingItemStatusChanged(IProcessingItem sender, ProcessingItemStatus status)
        {
            switch (status)
            {
                case ProcessingItemStatus.Aborted:
                case ProcessingItemStatus.Failed:
                case ProcessingItemStatus.Processed:
                    // unregister
                    sender.ProcessingItemStatusChanged -= OnProcessingItemStatusChanged;

                    // allow any thread to synchronize on this, and process the bitmap
                    processingDone.Set();
                    break;
            }
        }

        #endregion

        readonly string sessionPrintFolder;
        /// <summary>
        /// Manual reset: once set, it stays set, so every later Wait returns at once.
        /// </summary>
        readonly ManualResetEventSlim processingDone = new ManualResetEventSlim(false);
        readonly object         bitmapProcessLock = new object();
        readonly IProcessingService processingService;
        readonly IPrintItem printItem;
        /// <summary>
        /// Static, so the setting is read once per process, not per provider.
        /// </summary>
        readonly static bool DeleteTempImages = Properties.Settings.Default.DeleteTempImages;

        INotifiableProcessingItem processingItem;
        /// <summary>
        /// Volatile so the unlocked null check in GetBitmap sees a bitmap assigned by another
        /// thread.
        /// </summary>
        volatile BitmapSource bitmap;
        bool isDisposed;
        #endregion
    }
}
