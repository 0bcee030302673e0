/*
 * View model over a metadata text settings object, exposing font family, colour, size, style,
 * weight, decorations and the chosen metadata kind and position for binding. Every setter writes
 * straight through to the model and raises PropertyChanged only when the value actually changes,
 * so the model holds all the state. The font command opens a Windows Forms font dialog seeded from
 * the current values, converting WPF styles and sizes to their System.Drawing counterparts. On OK
 * it writes the chosen font back through the same setters, and each setter raises its own
 * notification.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    #region Using Directives

    using System;
    using System.Linq.Expressions;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Media;

    using Dop.Mvvm.DialogBox;
    using Dop.UI.DialogBox;

    using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
    using LandeZa.OpticsPro.Export.Print.Models;
    using LandeZa.OpticsPro.Export.Print.Properties;
    using LandeZa.OpticsPro.Export.Print.Utils;

    using DxONET.ViewModel;

    using GalaSoft.MvvmLight.Command;

    #endregion // Using Directives

    internal class MetadataViewModel : ViewModelBase
    {
        #region Constants

        /// <summary>
        /// Font sizes that differ by 0.01 or less count as equal, so setting 12.005 over 12 neither
        /// writes nor notifies.
        /// </summary>
        private const double Epsilon = 0.01;

        #endregion

        #region Fields

        private readonly ICommand showFontDialogCommand;
        /// <summary>
        /// Holds all the state; the view model keeps no copies of its own.
        /// </summary>
        private readonly IMetadataSettings model;

        #endregion // Fields

        #region Constructors

        public MetadataViewModel(IMetadataSettings metadataSettings)
        {
            if (metadataSettings == null)
            {
                throw new ArgumentNullException("metadataSettings");
            }

            this.model = metadataSettings;

            this.showFontDialogCommand = new RelayCommand<object>(this.ShowFontDialog);
        }

        #endregion // Constructors

        #region Properties

        public FontFamily Font
        {
            get
            {
                return this.model.Font;
            }

            set
            {
                if (this.Font != value)
                {
                    this.model.Font = value;

                    this.RaisePropertyChanged(() => this.Font);
                }
            }
        }

        public Color FontColor
        {
            get
            {
                return this.model.FontColor;
            }

            set
            {
                if (this.FontColor != value)
                {
                    this.model.FontColor = value;
                    this.RaisePropertyChanged(() => this.FontColor);
                }
            }
        }

        public double FontSize
        {
            get
            {
                return this.model.FontSize;
            }

            set
            {
                if (Math.Abs(this.FontSize - value) > MetadataViewModel.Epsilon)
                {
                    this.model.FontSize = value;
                    this.RaisePropertyChanged(() => this.FontSize);
                }
            }
        }

        public FontStyle FontStyle
        {
            get
            {
                return this.model.FontStyle;
            }

            set
            {
                if (this.FontStyle != value)
                {
                    this.model.FontStyle = value;
                    this.RaisePropertyChanged(() => this.FontStyle);
                }
            }
        }

        public FontWeight FontWeight
        {
            get
            {
                return this.model.FontWeight;
            }

            set
            {
                if (this.FontWeight != value)
                {
                    this.model.FontWeight = value;
                    this.RaisePropertyChanged(() => this.FontWeight);
                }
            }
        }

        /// <summary>
        /// Read straight from the model; this class has no setter for it and raises no change
        /// notification for it.
        /// </summary>
        public bool IsStrikethrough
        {
            get
            {
                return this.model.IsStrikethrough;
            }
        }

        public bool IsUnderline
        {
            get
            {
                return this.model.IsUnderline;
            }
        }

        public MetadataType SelectedMetadata
        {
            get
            {
                // Converted between the model's and this layer's MetadataType by numeric value, so
                // the two enums must keep matching underlying values.
                return (MetadataType)this.model.SelectedMetadata;
            }

            set
            {
                if (this.SelectedMetadata != value)
                {
                    this.model.SelectedMetadata = (Interfaces.Models.MetadataType)value;
                    this.RaisePropertyChanged(() => this.SelectedMetadata);
                }
            }
        }

        public MetadataPosition SelectedMetadataPosition
        {
            get
            {
                // Uses the same numeric-value cast as SelectedMetadata, with the same need for
                // matching enum values.
                return (MetadataPosition)this.model.SelectedMetadataPosition;
            }

            set
            {
                if (this.SelectedMetadataPosition != value)
                {
                    this.model.SelectedMetadataPosition = (Interfaces.Models.MetadataPosition)value;
                    this.RaisePropertyChanged(() => this.SelectedMetadataPosition);
                }
            }
        }

        public TextDecorationCollection TextDecorations
        {
            get
            {
                return this.model.TextDecorations;
            }

            set
            {
                // Compared by reference, so a new collection holding the same decorations still
                // counts as a change and notifies.
                if (this.TextDecorations != value)
                {
                    this.model.TextDecorations = value;

                    this.RaisePropertyChanged(() => this.TextDecorations);
                }
            }
        }

        public ICommand ShowFontDialogCommand
        {
            get
            {
                return this.showFontDialogCommand;
            }
        }

        #endregion // Properties

        #region Methods

        private void ShowFontDialog(object parameter)
        {
            // Only Italic maps to the italic flag; any other WPF style, Oblique included, starts
            // from Regular.
            System.Drawing.FontStyle fontStyle =
                this.FontStyle.Equals(FontStyles.Italic) ? System.Drawing.FontStyle.Italic : System.Drawing.FontStyle.Regular;

            if (this.FontWeight.Equals(FontWeights.Bold))
            {
                fontStyle |= System.Drawing.FontStyle.Bold;
            }

            if (this.TextDecorations != null)
            {
                // Membership is tested with the first element of each predefined decoration
                // collection, and the Count guard avoids indexing an empty one.
                if (0 < System.Windows.TextDecorations.Strikethrough.Count
                    && this.TextDecorations.Contains(System.Windows.TextDecorations.Strikethrough[0]))
                {
                    fontStyle |= System.Drawing.FontStyle.Strikeout;
                }

                if (0 < System.Windows.TextDecorations.Underline.Count
                    && this.TextDecorations.Contains(System.Windows.TextDecorations.Underline[0]))
                {
                    fontStyle |= System.Drawing.FontStyle.Underline;
                }
            }

            // The dialog takes a System.Drawing font sized in points, so the size is converted
            // from device-independent units; 16 units open as 12 pt.
            var fontDialog = new System.Windows.Forms.FontDialog
            {
                FontMustExist = true,
                ShowColor = true,
                Color = System.Drawing.Color.FromArgb(
                    this.FontColor.A,
                    this.FontColor.R,
                    this.FontColor.G,
                    this.FontColor.B),
                Font = new System.Drawing.Font(
                                          this.Font.Source,
                                          (float)UnitConverter.ConvertFromDiu(this.FontSize, MeasurementUnit.Points),
                                          fontStyle),
                AllowScriptChange = false
            };

            try
            {
                // Cancelling returns here and leaves every setting untouched.
                if (fontDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    return;
                }
            }
            catch (ArgumentException)
            {
                // An ArgumentException from the dialog is reported as an unsupported font and also
                // leaves the settings unchanged.
                LandeZaMessageBox.Show(Resources.NotSupportedFont, Resources.PrintWindowTitle, LandeZaMessageBoxButton.OK, LandeZaMessageBoxImage.Information);
                return;
            }

            // Hyphens in the chosen family name become spaces before a WPF FontFamily is built
            // from it.
            string newFont = fontDialog.Font.Name.Replace('-', ' ');

            // Each assignment goes through its property setter, so only the values that actually
            // changed raise notifications.
            this.Font = new FontFamily(newFont);
            this.FontColor = System.Windows.Media.Color.FromArgb(fontDialog.Color.A, fontDialog.Color.R, fontDialog.Color.G, fontDialog.Color.B);
            // Converted back from points, so 12 pt becomes 16 units.
            this.FontSize = UnitConverter.ConvertToDiu(fontDialog.Font.SizeInPoints, MeasurementUnit.Points);
            this.FontStyle = fontDialog.Font.Italic ? FontStyles.Italic : FontStyles.Normal;
            this.FontWeight = fontDialog.Font.Bold ? FontWeights.Bold : FontWeights.Normal;

            // Decorations are rebuilt from the dialog's strikeout and underline flags alone.
            this.TextDecorations = MetadataSettings.CreateTextDecorationCollection(fontDialog.Font.Strikeout, fontDialog.Font.Underline);
        }

        #endregion // Methods
    }
}
