/*
 * CellViewModel gives a WPF view one print cell's image, its rotation and its caption with font
 * settings. The constructor checks its six dependencies, subscribes to the bitmap provider and the
 * layout and metadata settings, then asks the provider to process the image. The size it asks for
 * is the cell minus the measured caption height on the side where the caption sits. ImageRotation
 * starts from the provider's rotation and turns the image counter-clockwise when RotateToFit is on
 * and the image and cell orientations differ. The event handlers only re-raise property changes,
 * and Cleanup unsubscribes, disposes the provider and drops it so that Image then returns null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using DxONET.ViewModel;
using System.Windows;
using System.Windows.Media;
using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
using LandeZa.OpticsPro.Interfaces;
using DxONET.UI;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    /// <summary>
    /// Print cell viewmodel.
    /// </summary>
    public class CellViewModel : ViewModelBase
    {
        #region Fields

        /// <summary>
        /// The settings objects are read on every property get and never cached, so bindings always
        /// see the current values once a change notification fires.
        /// </summary>
        private readonly IPrinterSettings printerSettings;
        private readonly ILayoutSettings layoutSettings;
        private readonly IMetadataSettings metadataSettings;
        private readonly IColorManagementSettings colorSettings;
        private readonly IPrintItem printItem;
        /// <summary>
        /// Not readonly because Cleanup sets it to null, and GetImage checks for that null.
        /// </summary>
        private IPrintBitmapProvider bitmapProvider;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="LandeZa.OpticsPro.Export.Print.ViewModels.CellViewModel"/> class.
        /// </summary>
        /// <param name="printerSettings">The printer settings.</param>
        /// <param name="layoutSettings">The layout settings.</param>
        /// <param name="metadataSettings">The metadata settings.</param>
        /// <param name="colorSettings">The color settings</param>
        /// <param name="item">The picture.</param>
        /// <param name="bitmapProvider">The bitmap provider.</param>
        public CellViewModel(IPrinterSettings printerSettings, ILayoutSettings layoutSettings, IMetadataSettings metadataSettings,
            IColorManagementSettings colorSettings, IPrintItem item, IPrintBitmapProvider bitmapProvider)
        {
            // All arguments are checked before any field is assigned or any event is subscribed,
            // so a constructor that throws leaves no handlers attached to the shared settings.
            if (printerSettings == null)
            {
                throw new ArgumentNullException(nameof(printerSettings));
            }

            if (layoutSettings == null)
            {
                throw new ArgumentNullException(nameof(layoutSettings));
            }

            if (metadataSettings == null)
            {
                throw new ArgumentNullException(nameof(metadataSettings));
            }

            if (colorSettings == null)
            {
                throw new ArgumentNullException(nameof(colorSettings));
            }

            if (item == null)
            {
                throw new ArgumentNullException(nameof(item));
            }

            if (bitmapProvider == null)
            {
                throw new ArgumentNullException(nameof(bitmapProvider));
            }

            this.printerSettings = printerSettings;
            this.layoutSettings = layoutSettings;
            this.metadataSettings = metadataSettings;
            this.colorSettings = colorSettings;
            this.printItem = item;
            this.bitmapProvider = bitmapProvider;

            // Subscribing before the request means a BitmapChanged raised in response to it
            // already reaches OnBitmapChanged.
            this.RegisterEvents();

            // The size is the image area of the cell. For example, a 400 x 300 cell with the
            // caption left of the image and a caption text height of 30 requests 370 x 300.
            this.bitmapProvider.RequestProcess(this.GetCellWidth(), this.GetCellHeight(), this.printerSettings.SelectedResolution, 
                this.colorSettings);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the source.
        /// </summary>
        /// <value>The source.</value>
        public ImageSource Image
        {
            get
            {
                return this.GetImage();
            }
        }

        /// <summary>
        /// Gets the image rotation.
        /// </summary>
        /// <value>The image rotation.</value>
        public ImageRotation ImageRotation
        {
            get
            {
                var rotation = this.bitmapProvider.Rotation;

                // Image calls GetImage on every read, so while the provider has no bitmap, or
                // after Cleanup, the provider's rotation is returned unchanged.
                if (this.layoutSettings.RotateToFit && this.Image != null)
                {
                    // Ratios compare the image as displayed. For example, a 600 x 400 bitmap at
                    // Rotate90 counts as 400 x 600 (ratio 0.67), and in a 500 x 300 cell (ratio
                    // 1.67) the orientations differ, so the rotation is turned.
                    var imageRatio = (this.GetImageWidth(this.Image, rotation) / this.GetImageHeight(this.Image, rotation));
                    var cellRatio = (this.GetCellWidth() / this.GetCellHeight());

                    // A ratio of exactly 1 on either side never triggers a turn, so square images
                    // or cells keep the provider's rotation.
                    if (((imageRatio > 1) && (cellRatio < 1)) || ((imageRatio < 1) && (cellRatio >1))) 
                    {
                        rotation = RotationHelper.Instance.RotateCounterClockwise(rotation);
                    }
                }

                return rotation;
            }
        }

        /// <summary>
        /// Whether we should crop to fill.
        /// </summary>
        public bool CropToFill
        {
            get
            {
                return this.layoutSettings.CropToFill;
            }
        }

        /// <summary>
        /// Gets the caption visibility.
        /// </summary>
        /// <value>The caption visibility.</value>
        public bool CaptionVisibility
        {
            get
            {
                // This depends only on the metadata type, so the caption can be visible yet empty,
                // for example when the item name is empty.
                return this.metadataSettings.SelectedMetadata != Interfaces.Models.MetadataType.None;
            }
        }

        /// <summary>
        /// Gets the caption.
        /// </summary>
        /// <value>The caption.</value>
        public string Caption
        {
            get
            {
                // Any other value, including None, gives an empty caption, which GetFontHeight
                // measures as zero height so the cell keeps its full size.
                switch(this.metadataSettings.SelectedMetadata)
                {
                    case Interfaces.Models.MetadataType.ImageName:
                        return this.GetCaptionName();
                    case Interfaces.Models.MetadataType.ImageNameAndDate:
                        return this.GetCaptionNameAndDate();
                    case Interfaces.Models.MetadataType.Exif:
                        return this.GetCaptionNameAndExif();
                    default:
                        return string.Empty;
                }
            }
        }

        /// <summary>
        /// Gets the caption position.
        /// </summary>
        /// <value>The caption position.</value>
        public Interfaces.Models.MetadataPosition CaptionPosition
        {
            get
            {
                return this.metadataSettings.SelectedMetadataPosition;
            }
        }

        /// <summary>
        /// Gets the caption font family.
        /// </summary>
        /// <value>The caption font family.</value>
        public FontFamily FontFamily
        {
            get
            {
                return this.metadataSettings.Font;
            }
        }

        /// <summary>
        /// Gets the caption font weight.
        /// </summary>
        /// <value>The caption font weight.</value>
        public FontWeight FontWeight 
        {
            get
            {
                return this.metadataSettings.FontWeight;
            }
        }

        /// <summary>
        /// Gets the caption font style.
        /// </summary>
        /// <value>The caption font style.</value>
        public FontStyle FontStyle 
        {
            get
            {
                return this.metadataSettings.FontStyle;
            }
        }

        /// <summary>
        /// Gets the caption font size.
        /// </summary>
        /// <value>The caption font size.</value>
        public double FontSize 
        {
            get
            {
                return this.metadataSettings.FontSize;
            }
        }

        /// <summary>
        /// Gets the caption font color.
        /// </summary>
        /// <value>The caption font color.</value>
        public Color FontColor 
        {
            get
            {
                return this.metadataSettings.FontColor;
            }
        }

        /// <summary>
        /// Gets the caption text decorations.
        /// </summary>
        /// <value>The caption text decorations.</value>
        public TextDecorationCollection TextDecorations 
        {
            get
            {
                return this.metadataSettings.TextDecorations;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Cleanups this instance.
        /// </summary>
        public override void Cleanup()
        {
            // Unsubscribing comes first so that events raised while the provider is disposed no
            // longer reach this instance.
            this.UnRegisterEvents();
            this.bitmapProvider.Dispose();
            this.bitmapProvider = null;

            // Must raise image - it could be loading the full res and take forever.
            this.RaisePropertyChanged(() => this.Image);
                        
            base.Cleanup();
        }

        internal ImageSource GetImage()
        {
            // Null only after Cleanup has released the provider.
            if (this.bitmapProvider == null)
            {
                return null;
            }

            return this.bitmapProvider.GetBitmap();
        }

        internal IPrintItem PrintItem
        {
            get
            {
                return this.printItem;
            }
        }

        private string GetCaptionName()
        {
            return this.printItem.Name;
        }

        private string GetCaptionNameAndDate()
        {
            StringBuilder builder = new StringBuilder();
            builder.AppendLine(this.printItem.Name);
            // AppendLine always ends the name with a newline, so without a shot date the caption
            // is the name followed by an empty second line.
            if (this.printItem.ShotDate != null)
            {
                // ToString uses the current culture, so the date and time order follows the user's
                // regional settings.
                builder.Append(this.printItem.ShotDate.Value.ToString(format: "g")); // "g" is General date/time pattern (short time)
            }

            return builder.ToString();
        }

        private string GetCaptionNameAndExif()
        {
            IList<string> captionElements = new List<string>();
            // Exposures of one second or more print as is, for example 2.5 gives "2.5 s". Shorter
            // ones print as a reciprocal, and zero is left out.
            if (this.printItem.ExposureTime != null)
            {
                if (this.printItem.ExposureTime.Value >= 1)
                {
                    captionElements.Add(string.Format(format: "{0} s", arg0: this.printItem.ExposureTime));                    
                }
                else if (!this.printItem.ExposureTime.Value.Equals(0))
                {
                    // Example: 0.008 gives 1/0.008 = 125, shown as "1/125 s". Math.Round by
                    // default rounds midpoints to the even number.
                    captionElements.Add(string.Format(format: "1/{0} s", arg0: Math.Round(1 / this.printItem.ExposureTime.Value)));
                }
            }

            // Each EXIF value is added only when the item has it, so missing values drop out of
            // the joined line with no extra separator.
            if (this.printItem.Aperture != null)
            {
                captionElements.Add(string.Format(format: "F{0}", arg0: this.printItem.Aperture));                
            }

            if (this.printItem.FocalLength != null)
            {
                captionElements.Add(string.Format(format: "{0} mm", arg0: this.printItem.FocalLength));
            }

            if (this.printItem.ISO != null)
            {
                captionElements.Add(string.Format(format: "ISO {0}", arg0: this.printItem.ISO));
            }

            // The result is the name on one line and the present values joined by " - " on the
            // next, for example "1/125 s - F8 - 50 mm - ISO 200".
            var caption = new StringBuilder();

            caption.AppendLine(this.printItem.Name);
            caption.Append(string.Join(separator: " - ", values: captionElements));

            return caption.ToString();
        }
               
        /// <summary>
        /// At 90 or 270 degrees the bitmap's width and height swap, so ratio checks use the size as
        /// it will be displayed.
        /// </summary>
        private double GetImageWidth(ImageSource image, ImageRotation rotation)
        {
            return ((rotation == ImageRotation.Rotate90) || (rotation == ImageRotation.Rotate270)) ? image.Height : image.Width;
        }

        private double GetImageHeight(ImageSource image, ImageRotation rotation)
        {
            return ((rotation == ImageRotation.Rotate90) || (rotation == ImageRotation.Rotate270)) ? image.Width : image.Height;
        }

        /// <summary>
        /// A caption beside the image takes its measured text height out of the width. The reserved
        /// amount therefore depends on the caption text and font, not on a fixed margin.
        /// </summary>
        private double GetCellWidth()
        {
            if ((this.metadataSettings.SelectedMetadata != Interfaces.Models.MetadataType.None) && 
                ((this.metadataSettings.SelectedMetadataPosition == Interfaces.Models.MetadataPosition.LeftOfImage) || (this.metadataSettings.SelectedMetadataPosition == Interfaces.Models.MetadataPosition.RightOfImage)))
            {
                return (this.layoutSettings.CellWidth - this.GetFontHeight());
            }
            else
            {
                return this.layoutSettings.CellWidth;
            }
        }

        /// <summary>
        /// Same rule as GetCellWidth, applied to the height for captions above or below the image.
        /// </summary>
        private double GetCellHeight()
        {
            if ((this.metadataSettings.SelectedMetadata != Interfaces.Models.MetadataType.None) && 
                ((this.metadataSettings.SelectedMetadataPosition == Interfaces.Models.MetadataPosition.AboveImage) || (this.metadataSettings.SelectedMetadataPosition == Interfaces.Models.MetadataPosition.BelowImage)))
            {
                return (this.layoutSettings.CellHeight - this.GetFontHeight());
            }
            else
            {
                return this.layoutSettings.CellHeight;
            }
        }

        /// <summary>
        /// This measures the full current caption with the current font, so a two-line caption
        /// (name plus date or EXIF) reports the height of both lines.
        /// </summary>
        private double GetFontHeight()
        {
            if (string.IsNullOrEmpty(this.Caption))
            {
                return 0;
            }
            else
            {
                // Stretch is fixed at Normal because the metadata settings have no stretch, and
                // the black brush has no effect on the measured height.
                var typeface = new Typeface(this.FontFamily, this.FontStyle, this.FontWeight, FontStretches.Normal);
                var formattedText = new FormattedText(
                    this.Caption, 
                    System.Globalization.CultureInfo.CurrentCulture, 
                    FlowDirection.LeftToRight, 
                    typeface, 
                    this.FontSize, 
                    Brushes.Black);
                
                // Calling Caption here rebuilds the caption string, so each cell size query
                // formats the text again.
                return formattedText.Height;
            }
        }

        /// <summary>
        /// CellSizeChanged and LayoutChanged share one handler. Every subscription here must have
        /// its matching removal in UnRegisterEvents.
        /// </summary>
        private void RegisterEvents()
        {
            this.bitmapProvider.BitmapChanged += this.OnBitmapChanged;
            this.layoutSettings.CellSizeChanged += this.OnLayoutChanged;
            this.layoutSettings.LayoutChanged += this.OnLayoutChanged;
            this.metadataSettings.CaptionChanged += this.OnCaptionChanged;
            this.metadataSettings.FontChanged += this.OnFontChanged;
        }

        /// <summary>
        /// Must match RegisterEvents handler for handler, or this instance would stay reachable
        /// from the settings after Cleanup.
        /// </summary>
        private void UnRegisterEvents()
        {
            // Runs while bitmapProvider is still set, because Cleanup calls this before disposing
            // the provider and nulling the field.
            this.bitmapProvider.BitmapChanged -= this.OnBitmapChanged;
            this.layoutSettings.CellSizeChanged -= this.OnLayoutChanged;
            this.layoutSettings.LayoutChanged -= this.OnLayoutChanged;
            this.metadataSettings.CaptionChanged -= this.OnCaptionChanged;
            this.metadataSettings.FontChanged -= this.OnFontChanged;
        }

        /// <summary>
        /// The parameter is ignored because each cell listens only to its own provider.
        /// </summary>
        private void OnBitmapChanged(IPrintBitmapProvider printBitmapProvider)
        {
            this.RaisePropertyChanged(() => this.Image);
            this.RaisePropertyChanged(() => this.ImageRotation);
        }

        /// <summary>
        /// ImageRotation is raised because RotateToFit and the cell's aspect ratio can both change
        /// with the layout.
        /// </summary>
        private void OnLayoutChanged()
        {
            this.RaisePropertyChanged(() => this.ImageRotation);
            this.RaisePropertyChanged(() => this.CropToFill);
        }

        /// <summary>
        /// ImageRotation is raised because a caption change alters the caption height that
        /// GetCellWidth and GetCellHeight subtract, which can change the cell's ratio.
        /// </summary>
        private void OnCaptionChanged()
        {
            this.RaisePropertyChanged(() => this.Caption);
            this.RaisePropertyChanged(() => this.CaptionVisibility);
            this.RaisePropertyChanged(() => this.CaptionPosition);
            this.RaisePropertyChanged(() => this.ImageRotation);
        }

        /// <summary>
        /// ImageRotation is raised because font changes alter the measured caption height and so
        /// the cell's ratio.
        /// </summary>
        private void OnFontChanged()
        {
            this.RaisePropertyChanged(() => this.FontFamily);
            this.RaisePropertyChanged(() => this.FontWeight);
            this.RaisePropertyChanged(() => this.FontStyle);
            this.RaisePropertyChanged(() => this.FontSize);
            this.RaisePropertyChanged(() => this.FontColor);
            this.RaisePropertyChanged(() => this.TextDecorations);
            this.RaisePropertyChanged(() => this.ImageRotation);
        }

        #endregion
    }
}
