/*
 * Holds how a metadata caption is drawn on a printed page: which metadata to show, where it sits,
 * and its font family, size, style, weight, colour and decorations. Each setter stores its value
 * and then raises FontChanged for appearance properties or CaptionChanged for content and
 * position, so listeners can redraw after any single change. LoadSettings copies stored values
 * from a Settings object through those setters, so one load raises several events. SaveSettings
 * writes the values back, reducing the decoration collection to two flags.
 */
namespace LandeZa.OpticsPro.Export.Print.Models
{
    using System;
    using System.Linq;
    using System.Windows;
    using System.Windows.Media;

    using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
    using LandeZa.OpticsPro.Export.Print.Properties;
    using LandeZa.OpticsPro.Export.Print.Utils;
    using LandeZa.OpticsPro.Export.Print.ViewModels;
    using MetadataPosition = LandeZa.OpticsPro.Export.Print.Interfaces.Models.MetadataPosition;
    using MetadataType = LandeZa.OpticsPro.Export.Print.Interfaces.Models.MetadataType;

    public class MetadataSettings : IMetadataSettings, ISettingsBase
    {
        private Color fontColor;
        private TextDecorationCollection textDecorations;
        private MetadataType selectedMetadata;
        private MetadataPosition selectedMetadataPosition;
        private FontFamily font;
        private double fontSize;
        private FontStyle fontStyle;
        private FontWeight fontWeight;
        private readonly Settings defaultSettings;

        /// <summary>
        /// Raised after any font-related setter runs, even when the new value equals the old one.
        /// </summary>
        public event Action FontChanged;
        public event Action CaptionChanged;

        /// <summary>
        /// Chains to the internal constructor first, so defaultSettings is assigned before these
        /// setters run. The defaults are Tahoma at 8 points (converted by
        /// UnitConverter.ConvertToDiu), black, no metadata, and a position above the image.
        /// </summary>
        public MetadataSettings()
            : this(Settings.Default)
        {
            SelectedMetadata = MetadataType.None;
            SelectedMetadataPosition = MetadataPosition.AboveImage;
            Font = new FontFamily("Tahoma");
            FontSize = UnitConverter.ConvertToDiu(8d, MeasurementUnit.Points);
            FontColor = Colors.Black;
        }

        /// <summary>
        /// When called directly, this leaves every caption property at its type's default, such as
        /// a null Font and a FontSize of zero, until LoadSettings or the setters fill them.
        /// </summary>
        internal MetadataSettings(Settings settings)
        {
            this.defaultSettings = settings;
        }

        public TextDecorationCollection TextDecorations
        {
            get { return this.textDecorations; }
            set
            {
                this.textDecorations = value;
                RaiseEvent(this.FontChanged);
            }
        }

        public MetadataType SelectedMetadata
        {
            get
            {
                return this.selectedMetadata;
            }

            set
            {
                this.selectedMetadata = value;
                RaiseEvent(this.CaptionChanged);
            }
        }

        public MetadataPosition SelectedMetadataPosition
        {
            get
            {
                return this.selectedMetadataPosition;
            }

            set
            {
                this.selectedMetadataPosition = value;
                RaiseEvent(this.CaptionChanged);
            }
        }

        public FontFamily Font
        {
            get
            {
                return this.font;
            }

            set
            {
                this.font = value;
                RaiseEvent(this.FontChanged);
            }
        }

        public double FontSize
        {
            get
            {
                return this.fontSize;
            }

            set
            {
                this.fontSize = value;
                RaiseEvent(this.FontChanged);
            }
        }

        public FontStyle FontStyle
        {
            get
            {
                return this.fontStyle;
            }

            set
            {
                this.fontStyle = value;
                RaiseEvent(this.FontChanged);
            }
        }

        public FontWeight FontWeight
        {
            get
            {
                return this.fontWeight;
            }

            set
            {
                this.fontWeight = value;
                RaiseEvent(this.FontChanged);
            }
        }

        public Color FontColor
        {
            get
            {
                return this.fontColor;
            }

            set
            {
                // Alpha is forced to fully opaque, so a value with alpha 0x80 and RGB 10,20,30 is
                // stored as 0xFF,10,20,30; the property always reads back opaque.
                this.fontColor = Color.FromArgb(0xFF, value.R, value.G, value.B);
                RaiseEvent(this.FontChanged);
            }
        }

        public bool IsStrikethrough
        {
            get
            {
                return this.CheckTextDecoration(System.Windows.TextDecorations.Strikethrough);
            }
        }

        public bool IsUnderline
        {
            get
            {
                return this.CheckTextDecoration(System.Windows.TextDecorations.Underline);
            }
        }

        /// <summary>
        /// Builds the collection that IsStrikethrough and IsUnderline test against. With both flags
        /// false it returns an empty collection, not null. Freezing makes it read-only, so a change
        /// of decorations needs a new collection.
        /// </summary>
        public static TextDecorationCollection CreateTextDecorationCollection(bool isStrikethrough, bool isUnderline)
        {
            TextDecorationCollection textDecorationCollection = new TextDecorationCollection();

            if (isStrikethrough)
            {
                textDecorationCollection.Add(System.Windows.TextDecorations.Strikethrough);
            }

            if (isUnderline)
            {
                textDecorationCollection.Add(System.Windows.TextDecorations.Underline);
            }

            textDecorationCollection.Freeze();
            return textDecorationCollection;
        }

        public void LoadSettings()
        {
            this.SelectedMetadata = this.defaultSettings.Metadata;
            this.SelectedMetadataPosition = this.defaultSettings.Position;

            // An empty or whitespace name leaves Font unchanged. A stored name must exactly match
            // the Source of an installed family. Otherwise the fallback looks for the family whose
            // Source is "Global User Interface", and FirstOrDefault yields null if that is absent
            // too, so Font can become null.
            if (!string.IsNullOrWhiteSpace(this.defaultSettings.Font))
            {
                if (Fonts.SystemFontFamilies.Any(f => f.Source == this.defaultSettings.Font))
                {
                    this.Font = new FontFamily(this.defaultSettings.Font);
                }
                else
                {
                    this.Font = Fonts.SystemFontFamilies.FirstOrDefault(f => f.Source == "Global User Interface");
                }
            }

            // A zero or negative stored size keeps the current size, such as the constructor's
            // 8-point default.
            if (this.defaultSettings.FontSize > 0d)
            {
                this.FontSize = this.defaultSettings.FontSize;
            }

            this.FontColor = this.defaultSettings.FontColor;
            this.FontWeight = this.defaultSettings.FontWeight;
            this.FontStyle = this.defaultSettings.FontStyle;
            // Only the two stored flags are rebuilt, so strikethrough and underline are the only
            // decorations that survive a save followed by a load.
            this.TextDecorations = CreateTextDecorationCollection(this.defaultSettings.IsStrikethrough, this.defaultSettings.IsUnderline);
        }

        public void SaveSettings()
        {
            this.defaultSettings.Metadata = this.SelectedMetadata;
            this.defaultSettings.Position = this.SelectedMetadataPosition;
            // A null Font is stored as an empty string, which LoadSettings then skips, leaving the
            // font as it was.
            this.defaultSettings.Font = this.Font != null ? this.Font.Source : string.Empty;
            this.defaultSettings.FontSize = this.FontSize;
            this.defaultSettings.FontWeight = this.FontWeight;
            this.defaultSettings.FontStyle = this.FontStyle;
            this.defaultSettings.IsStrikethrough = this.IsStrikethrough;
            this.defaultSettings.IsUnderline = this.IsUnderline;
            this.defaultSettings.FontColor = this.FontColor;
        }

        /// <summary>
        /// The predefined collections passed in hold a single decoration, so only their first
        /// element is looked up in the current TextDecorations. A null current collection or an
        /// empty argument gives false.
        /// </summary>
        private bool CheckTextDecoration(TextDecorationCollection textDecoration)
        {
            if (this.TextDecorations == null)
            {
                return false;
            }

            if (textDecoration.Count > 0 && this.TextDecorations.Contains(textDecoration[0]))
            {
                return true;
            }

            return false;
        }

        private void RaiseEvent(Action action)
        {
            // The event's delegate was copied when it was passed in, so a handler removed on
            // another thread between the check and the call cannot cause a null call.
            if (action != null)
            {
                action();
            }
        }
    }
}
