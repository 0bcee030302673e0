/*
 * Holds the print export's colour management choices in memory and copies them to and from an
 * application Settings object. LoadSettings reads the stored mode, custom profile path, rendering
 * intent and sharpness into the properties, and SaveSettings writes the same values back. The
 * public constructor binds to Settings.Default, while the internal one accepts any Settings
 * instance.
 */
namespace LandeZa.OpticsPro.Export.Print.Models
{
    using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
    using LandeZa.OpticsPro.Export.Print.Properties;

    public class ColorManagementSettings : IColorManagementSettings, ISettingsBase
    {
        /// <summary>
        /// Fixed sharpness range of 0 to 300 with 150 as the midpoint default, exposed read-only
        /// through MinSharpness, MaxSharpness and DefaultSharpness.
        /// </summary>
        private const int minSharpness = 0;
        private const int maxSharpness = 300;
        private const int defaultSharpness = 150;
        private readonly Settings defaultSettings;

        public ColorManagementSettings()
            : this(Settings.Default)
        {
        }

        /// <summary>
        /// Takes the Settings instance that LoadSettings and SaveSettings read and write; the
        /// parameterless constructor passes Settings.Default here.
        /// </summary>
        internal ColorManagementSettings(Settings settings)
        {
            this.defaultSettings = settings;
        }

        public ColorManagementMode SelectedColorManagementMode { get; set; }

        public string CustomProfileFilepath { get; set; }

        public Dop.Correction.ICC.RenderingIntent CustomRenderingIntent { get; set; }

        public bool CustomBlackPointCompensation { get; set; }

        public int MinSharpness => minSharpness;

        public int MaxSharpness => maxSharpness;

        public int DefaultSharpness => defaultSharpness;

        public int Sharpness { get; set; }

        public void LoadSettings()
        {
            this.SelectedColorManagementMode = this.defaultSettings.ColorManagementMode;
            this.CustomProfileFilepath = this.defaultSettings.ColorManagementCustomProfileFilepath;
            this.CustomRenderingIntent = this.defaultSettings.ColorManagementCustomRenderingIntent;
            this.Sharpness = this.defaultSettings.ColorManagementSharpness;
        }

        public void SaveSettings()
        {
            this.defaultSettings.ColorManagementMode = this.SelectedColorManagementMode;
            this.defaultSettings.ColorManagementCustomProfileFilepath = this.CustomProfileFilepath;
            this.defaultSettings.ColorManagementCustomRenderingIntent = this.CustomRenderingIntent;
            this.defaultSettings.ColorManagementSharpness = this.Sharpness;
        }
    }
}
