/*
 * User-facing copy of the colour management choice with display labels; its members follow the
 * model enum's order, so their numeric values match.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    using System.ComponentModel;
    using DxONET.LocalizationHelpers;

    /// <summary>
    /// The color management mode.
    /// </summary>
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    public enum ColorManagementMode
    {
        /// <summary>
        /// Color management is done by the printer.
        /// </summary>
        [LocalizableEnum("Managed by the printer")]
        ManagedByPrinter = 0,

        /// <summary>
        /// Color management is done by the software and a custom ICC must be provided.
        /// </summary>
        [LocalizableEnum("Managed by LandeZa OpticsPro")]
        CustomIccProfile
    }
}
