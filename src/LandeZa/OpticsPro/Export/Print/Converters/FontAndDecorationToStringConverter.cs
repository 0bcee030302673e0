/*
 * Builds a font label from a two-value binding: the font family's source name, then the size
 * converted from device-independent units to points and rounded to a whole number, then the
 * localized point suffix.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

using LandeZa.OpticsPro.Export.Print.Utils;
using LandeZa.OpticsPro.Export.Print.Properties;

namespace LandeZa.OpticsPro.Export.Print.Converters
{
    [ValueConversion(typeof(double), typeof(string))]
    internal class FontAndDecorationToStringConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // Any other value count, or a null or non-FontFamily first value, yields an empty
            // string. A second value that is not a boxed double makes the cast throw.
            if (values.Length == 2 && values[0] != null)
            {
                var fontFamily = values[0] as FontFamily;
                if (fontFamily != null)
                {
                    var fontSize = (double) values[1];

                    return String.Format("{0}, {1:0}{2}", fontFamily.Source,
                        UnitConverter.ConvertFromDiu(fontSize, ViewModels.MeasurementUnit.Points),
                        Resources.Pt);
                }
            }
            return string.Empty;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
