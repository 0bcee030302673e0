/*
 * Describes the caption printed with each image, covering its content, position and font, and
 * raises events when the font or the caption changes.
 */
using System;
using System.Windows;
using System.Windows.Media;

namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public interface IMetadataSettings : ISettingsBase
    {
        event Action FontChanged;
        event Action CaptionChanged;

        TextDecorationCollection TextDecorations { get; set; }

        MetadataType SelectedMetadata { get; set; }
        MetadataPosition SelectedMetadataPosition { get; set; }
        FontFamily Font { get; set; }
        double FontSize { get; set; }
        FontStyle FontStyle { get; set; }
        FontWeight FontWeight { get; set; }
        Color FontColor { get; set; }
        /// <summary>
        /// These are read-only flags that sit beside the settable TextDecorations collection.
        /// </summary>
        bool IsStrikethrough { get; }
        bool IsUnderline { get; }
    }
}
