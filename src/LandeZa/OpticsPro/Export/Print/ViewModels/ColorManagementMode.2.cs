/*
 * User-facing copy of the colour management choice with display labels; its members follow the
 * model enum's order, so their numeric values match.
 */
using System.ComponentModel;
using DxONET.LocalizationHelpers;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    public enum ColorManagementMode
    {
        [LocalizableEnum("Managed by the printer")]
        ManagedByPrinter,
        [LocalizableEnum("Managed by LandeZa OpticsPro")]
        CustomIccProfile
    }
}
