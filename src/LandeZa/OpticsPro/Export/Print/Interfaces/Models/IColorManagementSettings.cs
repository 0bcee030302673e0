/*
 * Holds colour settings for printing: who manages colour, the custom ICC profile path and
 * rendering intent, and a sharpness value with its minimum, maximum and default bounds.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    /// <summary>
    /// Interface defining the settings for color management.
    /// </summary>
    public interface IColorManagementSettings : ISettingsBase
    {
        /// <summary>
        /// Gets or sets the selected color managment mode.
        /// </summary>
        ColorManagementMode SelectedColorManagementMode { get; set; }

        /// <summary>
        /// Gets or sets the absolute filepath to the ICC to apply for color management mode set
        /// with CustomIccProfile.
        /// </summary>
        string CustomProfileFilepath { get; set;  }

        /// <summary>
        /// Gets or sets the selected rendering intent.
        /// </summary>
        Dop.Correction.ICC.RenderingIntent CustomRenderingIntent { get; set; }

        /// <summary>
        /// Gets or sets the selected sharpness.
        /// </summary>
        int Sharpness { get; set; }

        /// <summary>
        /// Gets the minimum value allowed for sharpness.
        /// </summary>
        int MinSharpness { get; }

        /// <summary>
        /// Gets the maximum value allowed for sharpness.
        /// </summary>
        int MaxSharpness { get; }

        /// <summary>
        /// Gets the default value associated to sharpness.
        /// </summary>
        int DefaultSharpness { get; }
    }
}
