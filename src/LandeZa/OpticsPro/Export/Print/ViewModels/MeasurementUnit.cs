/*
 * Lists the units a user can pick for page measurements, each with a localizable display label;
 * Inches comes first, so it is the zero default.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    using System.ComponentModel;
    using DxONET.LocalizationHelpers;

    /// <summary>
    /// Defines a printer measure unit.
    /// </summary>
    [Localizable(true)]
    [TypeConverter(typeof(LocalizedEnumConverter))]
    internal enum MeasurementUnit
    {
        /// <summary>
        /// Inches based.
        /// </summary>
        [LocalizableEnum("Inches")]
        Inches,

        /// <summary>
        /// Centimeters based.
        /// </summary>
        [LocalizableEnum("Centimeters")]
        Centimeters,

        /// <summary>
        /// Millimeters based.
        /// </summary>
        [LocalizableEnum("Millimeters")]
        Millimeters,

        /// <summary>
        /// Points based (1 point = 1/72 inch)
        /// </summary>
        [LocalizableEnum("Points")]
        Points,

        /// <summary>
        /// Pica based (1 pica = 12 points)
        /// </summary>
        [LocalizableEnum("Picas")]
        Picas
    }
}
