/*
 * Attached Rows and Columns properties on a WPF Grid rebuild its row or column definitions, each
 * Auto sized, whenever either value changes, then place the grid's current children in reading
 * order. Both change handlers end in the same layout pass, and that pass reads the current Columns
 * value to wrap children into rows. The layout runs only when one of the two values changes, so
 * children added after the last change keep the Grid.Row and Grid.Column they already had.
 */
using System.Windows;
using System.Windows.Controls;

namespace LandeZa.OpticsPro.Export.Print.Behaviors
{
    public static class DynamicGridBehavior
    {
        /// <summary>
        /// Defaults to 1, and the callback runs only when the value actually changes, so setting
        /// the default again leaves the definitions untouched.
        /// </summary>
        public static readonly DependencyProperty RowsProperty = DependencyProperty.RegisterAttached("Rows", typeof(int), typeof(DynamicGridBehavior), new UIPropertyMetadata(1, OnGridRowsChanged));

        public static int GetRows(Grid control)
        {
            return (int)control.GetValue(DynamicGridBehavior.RowsProperty);
        }

        public static void SetRows(Grid control, int value)
        {
            control.SetValue(DynamicGridBehavior.RowsProperty, value);
        }

        /// <summary>
        /// Targets that are not a Grid are ignored. Clearing first makes the definition count equal
        /// the new value; zero or a negative value leaves the grid with no row definitions.
        /// </summary>
        private static void OnGridRowsChanged(DependencyObject depObj, DependencyPropertyChangedEventArgs e)
        {
            var grid = depObj as Grid;
            if (grid == null)
                return;

            grid.RowDefinitions.Clear();
            int rows = (int)e.NewValue;
            for (int i = 0; i < rows; i++)
            {
                var rowDefinition = new RowDefinition();
                rowDefinition.Height = new GridLength(1, GridUnitType.Auto);
                grid.RowDefinitions.Add(rowDefinition);
            }

            UpdateGridLayout(grid);
        }

        public static readonly DependencyProperty ColumnsProperty = DependencyProperty.RegisterAttached("Columns", typeof(int), typeof(DynamicGridBehavior), new UIPropertyMetadata(1, OnGridColumnsChanged));

        public static int GetColumns(Grid control)
        {
            return (int)control.GetValue(DynamicGridBehavior.ColumnsProperty);
        }

        public static void SetColumns(Grid control, int value)
        {
            control.SetValue(DynamicGridBehavior.ColumnsProperty, value);
        }

        /// <summary>
        /// Mirrors the row handler for columns; clearing before adding keeps the column count equal
        /// to the new value.
        /// </summary>
        private static void OnGridColumnsChanged(DependencyObject depObj, DependencyPropertyChangedEventArgs e)
        {
            var grid = depObj as Grid;
            if (grid == null)
                return;

            grid.ColumnDefinitions.Clear();
            int columns = (int)e.NewValue;
            for (int i = 0; i < columns; i++)
            {
                var colDefinition = new ColumnDefinition();
                colDefinition.Width = new GridLength(1, GridUnitType.Auto);
                grid.ColumnDefinitions.Add(colDefinition);
            }

            UpdateGridLayout(grid);
        }

        #region methodes méls

        /// <summary>
        /// Child n goes to row n / Columns and column n % Columns. With Columns = 3 and five
        /// children, the fifth child (n = 4) lands at row 1, column 1. The order is that of
        /// grid.Children.
        /// </summary>
        private static void UpdateGridLayout(Grid grid)
        {
            int itemIndex = 0;
            int columns = DynamicGridBehavior.GetColumns(grid);
            foreach (UIElement item in grid.Children)
            {
                Grid.SetRow(item, itemIndex / columns);
                Grid.SetColumn(item, itemIndex++ % columns);
            }
            // Forces a synchronous measure and arrange pass so the new positions are applied at
            // once.
            grid.UpdateLayout();

        }
        #endregion
    }
}
