using System;
using System.Globalization;
using System.Windows.Data;

namespace LandeZa.OpticsPro.Export.Print.Converters
{
    /// <summary>
    /// Gives the grid row or column of a page cell from its index, in the row-major order
    /// DynamicGridBehavior uses; the converter parameter says which of the two is wanted.
    /// </summary>
    [ValueConversion(typeof(int), typeof(int))]
    internal class CellIndexToGridPositionConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // values are the cell index and the column count, in that order. Until both are
            // known the cell stays in the first row and column.
            if (values.Length < 2 || !(values[0] is int) || !(values[1] is int) || (int)values[1] < 1)
            {
                return 0;
            }

            var cellIndex = (int)values[0];
            var columnCount = (int)values[1];

            // Example: cell 4 in a 3-column grid is in row 1, column 1.
            return parameter is GridPosition && (GridPosition)parameter == GridPosition.Column
                ? cellIndex % columnCount
                : cellIndex / columnCount;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
