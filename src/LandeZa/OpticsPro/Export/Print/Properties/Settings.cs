namespace LandeZa.OpticsPro.Export.Print.Properties
{
    #region Using Directives

    using System.Configuration;
    using System.Windows;
    using System.Windows.Media;

    using Dop.Correction.ICC;

    using ColorManagementMode = LandeZa.OpticsPro.Export.Print.Interfaces.Models.ColorManagementMode;
    using MetadataPosition = LandeZa.OpticsPro.Export.Print.Interfaces.Models.MetadataPosition;
    using MetadataType = LandeZa.OpticsPro.Export.Print.Interfaces.Models.MetadataType;

    #endregion // Using Directives

    /// <summary>
    /// The stored user choices of the print plug-in (layout, caption, colour management and
    /// upgrade flag). Every value is user scoped, so Save writes it to the user's configuration
    /// file and the next session reads it back; Upgrade copies the values of the previous version.
    /// </summary>
    internal sealed class Settings : ApplicationSettingsBase
    {
        #region Fields

        private static readonly Settings defaultInstance = (Settings)Synchronized(new Settings());

        #endregion // Fields

        #region Properties

        /// <summary>
        /// Gets the shared settings instance.
        /// </summary>
        public static Settings Default
        {
            get
            {
                return defaultInstance;
            }
        }

        [UserScopedSetting]
        [DefaultSettingValue("1")]
        public int Columns
        {
            get { return (int)this["Columns"]; }
            set { this["Columns"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("1")]
        public int Rows
        {
            get { return (int)this["Rows"]; }
            set { this["Rows"] = value; }
        }

        /// <summary>
        /// Margins in device-independent units; the layout clamps them to the printer minimum.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("0,0,0,0")]
        public Thickness Margins
        {
            get { return (Thickness)this["Margins"]; }
            set { this["Margins"] = value; }
        }

        /// <summary>
        /// A zero size means that no cell size was saved yet.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("0,0")]
        public Size CellSize
        {
            get { return (Size)this["CellSize"]; }
            set { this["CellSize"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("False")]
        public bool RotateToFit
        {
            get { return (bool)this["RotateToFit"]; }
            set { this["RotateToFit"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("False")]
        public bool CropToFill
        {
            get { return (bool)this["CropToFill"]; }
            set { this["CropToFill"] = value; }
        }

        /// <summary>
        /// The measurement unit shown for margins and cells, stored as its number.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("0")]
        public int MarginUnits
        {
            get { return (int)this["MarginUnits"]; }
            set { this["MarginUnits"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("None")]
        public MetadataType Metadata
        {
            get { return (MetadataType)this["Metadata"]; }
            set { this["Metadata"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("AboveImage")]
        public MetadataPosition Position
        {
            get { return (MetadataPosition)this["Position"]; }
            set { this["Position"] = value; }
        }

        /// <summary>
        /// The caption font family name; empty keeps the default font.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string Font
        {
            get { return (string)this["Font"]; }
            set { this["Font"] = value; }
        }

        /// <summary>
        /// The caption font size in device-independent units; zero keeps the default size.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("0")]
        public double FontSize
        {
            get { return (double)this["FontSize"]; }
            set { this["FontSize"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("#FF000000")]
        public Color FontColor
        {
            get { return (Color)this["FontColor"]; }
            set { this["FontColor"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("Normal")]
        public FontWeight FontWeight
        {
            get { return (FontWeight)this["FontWeight"]; }
            set { this["FontWeight"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("Normal")]
        public FontStyle FontStyle
        {
            get { return (FontStyle)this["FontStyle"]; }
            set { this["FontStyle"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("False")]
        public bool IsStrikethrough
        {
            get { return (bool)this["IsStrikethrough"]; }
            set { this["IsStrikethrough"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("False")]
        public bool IsUnderline
        {
            get { return (bool)this["IsUnderline"]; }
            set { this["IsUnderline"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("ManagedByPrinter")]
        public ColorManagementMode ColorManagementMode
        {
            get { return (ColorManagementMode)this["ColorManagementMode"]; }
            set { this["ColorManagementMode"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string ColorManagementCustomProfileFilepath
        {
            get { return (string)this["ColorManagementCustomProfileFilepath"]; }
            set { this["ColorManagementCustomProfileFilepath"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("Perceptual")]
        public RenderingIntent ColorManagementCustomRenderingIntent
        {
            get { return (RenderingIntent)this["ColorManagementCustomRenderingIntent"]; }
            set { this["ColorManagementCustomRenderingIntent"] = value; }
        }

        /// <summary>
        /// Sharpness on the model scale, 0 to 300; 150 is the default of the colour settings.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("150")]
        public int ColorManagementSharpness
        {
            get { return (int)this["ColorManagementSharpness"]; }
            set { this["ColorManagementSharpness"] = value; }
        }

        /// <summary>
        /// The custom ICC profiles added by the user, as serialized by the profile collection.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string ColorManagementCustomIccProfiles
        {
            get { return (string)this["ColorManagementCustomIccProfiles"]; }
            set { this["ColorManagementCustomIccProfiles"] = value; }
        }

        /// <summary>
        /// The full name of the printer chosen last; empty selects the default printer.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("")]
        public string PrinterName
        {
            get { return (string)this["PrinterName"]; }
            set { this["PrinterName"] = value; }
        }

        /// <summary>
        /// The width and height of the page size chosen last, in device-independent units.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("0,0")]
        public Size PageSize
        {
            get { return (Size)this["PageSize"]; }
            set { this["PageSize"] = value; }
        }

        [UserScopedSetting]
        [DefaultSettingValue("Portrait")]
        public System.Printing.PageOrientation PageOrientation
        {
            get { return (System.Printing.PageOrientation)this["PageOrientation"]; }
            set { this["PageOrientation"] = value; }
        }

        /// <summary>
        /// The resolution chosen last, in dots per inch; 0 keeps the printer's own.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("0")]
        public int Resolution
        {
            get { return (int)this["Resolution"]; }
            set { this["Resolution"] = value; }
        }

        /// <summary>
        /// True until the values of a previous version have been copied by Upgrade.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("True")]
        public bool NeedsUpgradedSettings
        {
            get { return (bool)this["NeedsUpgradedSettings"]; }
            set { this["NeedsUpgradedSettings"] = value; }
        }

        /// <summary>
        /// Whether the rendered print images are deleted once their page is released.
        /// </summary>
        [UserScopedSetting]
        [DefaultSettingValue("True")]
        public bool DeleteTempImages
        {
            get { return (bool)this["DeleteTempImages"]; }
            set { this["DeleteTempImages"] = value; }
        }

        #endregion // Properties
    }
}
