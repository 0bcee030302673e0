/*
 * Turns a printer page media size into something to display. A size name that the view-model enum
 * also defines is returned as that enum value. Any other size becomes a string with its name and
 * its width and height in millimetres.
 */
using System;
using System.Globalization;
using System.Printing;
using System.Windows.Data;
using LandeZa.OpticsPro.Export.Print.Properties;
using LandeZa.OpticsPro.Export.Print.Utils;

namespace LandeZa.OpticsPro.Export.Print.Converters
{
    [ValueConversion(typeof(PageMediaSize), typeof(string))]
    internal class PageMediaSizeToStringConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var pageMediaSize = value as PageMediaSize;

            // A null or non-PageMediaSize input returns the System.Printing Unknown value itself,
            // not a string.
            if (pageMediaSize == null)
            {
                return PageMediaSizeName.Unknown;
            }

            var name = pageMediaSize.PageMediaSizeName.GetValueOrDefault(PageMediaSizeName.Unknown);

            // The cast maps by numeric value, so only names whose number is defined in the
            // view-model enum take this path. Every other name, and Unknown, falls through to the
            // formatted string.
            if (name != PageMediaSizeName.Unknown && Enum.IsDefined(typeof(ViewModels.PageMediaSizeName), (ViewModels.PageMediaSizeName)name))
            {
                return (ViewModels.PageMediaSizeName)name;
            }
            
            var format = "{0} ({1:F1} x {2:F1} {3})";

            // Width and height are converted from device-independent units and shown with one
            // decimal place. A missing dimension is formatted as 0.0.
            return string.Format(format, name.ToString(),
                UnitConverter.ConvertFromDiu(pageMediaSize.Width.GetValueOrDefault(), ViewModels.MeasurementUnit.Millimeters),
                UnitConverter.ConvertFromDiu(pageMediaSize.Height.GetValueOrDefault(), ViewModels.MeasurementUnit.Millimeters),
                Resources.Mm);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
