/*
 * Computes the outer margin of one cell in a grid from a four-value binding: spacing, zero-based
 * cell index, row count and column count. The result is a Thickness with only right and bottom
 * set, so spacing falls between cells and never after the last row or column.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace LandeZa.OpticsPro.Export.Print.Converters
{
    [ValueConversion(typeof(Size), typeof(Thickness))]
    internal class CellSpacingToMarginConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            // The values must come in this order and with these exact types, or the unboxing casts
            // throw.
            var cellSpacing = (Size)values[0];
            var cellCount = (int)values[1];
            var rowCount = (int)values[2];
            var columnCount = (int)values[3];

            if (columnCount == 1)
            {
                cellSpacing.Width = 0;
            }

            if (rowCount == 1)
            {
                cellSpacing.Height = 0;
            }

            // Cells are numbered row by row. With 3 columns and 2 rows, index 5 gives row 1 and
            // column 2. That cell is in both the last row and the last column, so its margin is
            // all zero.
            var row = cellCount / columnCount;
            var col = cellCount % columnCount;

            if (row == rowCount - 1)
            {
                cellSpacing.Height = 0;
            }

            if (col == columnCount - 1)
            {
                cellSpacing.Width = 0;
            }

            return new Thickness(0, 0, cellSpacing.Width, cellSpacing.Height);
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
