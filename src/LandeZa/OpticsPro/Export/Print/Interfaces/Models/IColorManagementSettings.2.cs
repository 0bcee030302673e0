/*
 * Holds colour settings for printing: who manages colour, the custom ICC profile path and
 * rendering intent, and a sharpness value with its minimum, maximum and default bounds.
 */
using Dop.Correction.ICC;

namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public interface IColorManagementSettings : ISettingsBase
    {
        ColorManagementMode SelectedColorManagementMode { get; set; }

        string CustomProfileFilepath { get; set; }

        RenderingIntent CustomRenderingIntent { get; set; }

        int Sharpness { get; set; }

        int MinSharpness { get; }
        int MaxSharpness { get; }
        int DefaultSharpness { get; }
    }
}
