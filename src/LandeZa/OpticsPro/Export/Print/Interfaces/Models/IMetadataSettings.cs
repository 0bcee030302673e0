/*
 * Describes the caption printed with each image, covering its content, position and font, and
 * raises events when the font or the caption changes.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    using System;
    using System.Windows;
    using System.Windows.Media;

    /// <summary>
    /// Interface defining the settings for image metadata.
    /// </summary>
    public interface IMetadataSettings : ISettingsBase
    {
        /// <summary>
        /// Indicates that the font of metadata has changed.
        /// </summary>
        event Action FontChanged;

        /// <summary>
        /// Indicates that the caption formatting has changed.
        /// </summary>
        event Action CaptionChanged;

        /// <summary>
        /// Gets or sets the text decoration.
        /// </summary>
        TextDecorationCollection TextDecorations { get; set; }

        /// <summary>
        /// Gets or sets the selected image token for caption.
        /// </summary>
        MetadataType SelectedMetadata { get; set; }

        /// <summary>
        /// Gets or sets the position of the caption.
        /// </summary>
        MetadataPosition SelectedMetadataPosition { get; set; }

        /// <summary>
        /// Gets or sets the selected font for the caption.
        /// </summary>
        FontFamily Font { get; set; }

        /// <summary>
        /// Gets or sets the selected font size for the caption.
        /// </summary>
        double FontSize { get; set; }

        /// <summary>
        /// Gets or sets the selected font style for the caption.
        /// </summary>
        FontStyle FontStyle { get; set; }

        /// <summary>
        /// Gets or sets the selected font weight for the caption.
        /// </summary>
        FontWeight FontWeight { get; set; }

        /// <summary>
        /// Gets or sets the selected font color for the caption.
        /// </summary>
        Color FontColor { get; set; }

        /// <summary>
        /// Gets a value indicating whether the strikethrough is active or not.
        /// These are read-only flags that sit beside the settable TextDecorations collection.
        /// </summary>
        bool IsStrikethrough { get; }

        /// <summary>
        /// Gets a value indicating whether the underline is active or not.
        /// </summary>
        bool IsUnderline { get; }
    }
}
