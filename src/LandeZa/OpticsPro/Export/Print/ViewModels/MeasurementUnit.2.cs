/*
 * Lists the units a user can pick for page measurements, each with a localizable display label;
 * Inches comes first, so it is the zero default.
 */
using System.ComponentModel;
using DxONET.LocalizationHelpers;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    internal enum MeasurementUnit
    {
        [LocalizableEnum("Inches")]
        Inches,
        [LocalizableEnum("Centimeters")]
        Centimeters,
        [LocalizableEnum("Millimeters")]
        Millimeters,
        [LocalizableEnum("Points")]
        Points,
        [LocalizableEnum("Picas")]
        Picas
    }
}
