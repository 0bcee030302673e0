/*
 * Converts a MeasurementUnit into its localised abbreviation from the resource strings, one way
 * only, for display next to a value. A null value gives an empty string.
 */
using System;
using System.Windows.Data;
using System.Windows.Markup;

using LandeZa.OpticsPro.Export.Print.Properties;
using LandeZa.OpticsPro.Export.Print.ViewModels;

namespace LandeZa.OpticsPro.Export.Print.Converters
{
    [ValueConversion(typeof(MeasurementUnit), typeof(string))]
    class MeasurementUnitToStringConverter : IValueConverter
    {
        #region IValueConverter Implementation

        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var result = string.Empty;
            if (value == null)
                return result;

            switch ((MeasurementUnit)value)
            {
                case MeasurementUnit.Centimeters: 
                    result = Resources.Cm;
                    break;
                case MeasurementUnit.Inches: 
                    result = Resources.In;
                    break;
                case MeasurementUnit.Millimeters: 
                    result = Resources.Mm;
                    break;
                case MeasurementUnit.Picas: 
                    result = Resources.Pc;
                    break;
                case MeasurementUnit.Points: 
                    result = Resources.Pt;
                    break;
            }

            // Every non-null result gets a leading space. A unit not listed above returns just
            // that single space, while null returns an empty string.
            return " " + result;
        }

        /// <summary>
        /// Always throws, so bindings that use this converter must be one way.
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotSupportedException();
        }

        #endregion
    }
}
