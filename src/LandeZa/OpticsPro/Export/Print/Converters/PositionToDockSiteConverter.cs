/*
 * Maps where metadata sits relative to an image onto the DockPanel side it docks to: below to
 * Bottom, above to Top, left to Left and right to Right.
 */
using System;
using System.Globalization;
using System.Windows.Controls;
using System.Windows.Data;

using LandeZa.OpticsPro.Export.Print.Interfaces.Models;

namespace LandeZa.OpticsPro.Export.Print.Converters
{
    public class PositionToDockSiteConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            switch ((MetadataPosition) value)
            {
                case MetadataPosition.BelowImage:
                    return Dock.Bottom;
                case MetadataPosition.AboveImage:
                    return Dock.Top;
                case MetadataPosition.LeftOfImage:
                    return Dock.Left;
                case MetadataPosition.RightOfImage:
                    return Dock.Right;
                default:
                    // Any value outside the four handled positions throws. A null value already
                    // fails in the unboxing cast above.
                    throw new ArgumentOutOfRangeException();
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
