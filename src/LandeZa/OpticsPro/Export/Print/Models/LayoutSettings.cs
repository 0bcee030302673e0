/*
 * Keeps the page layout of a grid of image cells consistent: row and column counts, per-side
 * margins, cell size and the spacing between cells, all in device-independent units. The printer
 * settings supply the page size, the orientation and the hardware minimum margins. From these the
 * class derives the largest row and column counts, the largest margins and the largest cell size,
 * and clamps the user values into those ranges. Spacing is not set by the user; it is computed
 * from the width or height that cells and margins leave over. Changes are reported through three
 * parameterless events, and LoadSettings and SaveSettings copy values to and from a Settings
 * instance.
 */
using System;
using System.Printing;
using System.Windows;
using DxONET.Helpers;
using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
using LandeZa.OpticsPro.Export.Print.Properties;
using LandeZa.OpticsPro.Export.Print.Utils;
using LandeZa.OpticsPro.Export.Print.ViewModels;
using PageOrientation = System.Printing.PageOrientation;

namespace LandeZa.OpticsPro.Export.Print.Models
{
    public class LayoutSettings : ILayoutSettings
    {
        #region Constants and Fields

        /// <summary>
        /// Tolerance in device-independent units below which two lengths count as equal. Setters
        /// use it to ignore tiny changes, so those raise no event.
        /// </summary>
        private const double Epsilon = 0.001;

        /// <summary>
        /// One hundredth of a point in device-independent units. It is used only to tell whether a
        /// cell sat at its previous maximum size.
        /// </summary>
        private static readonly double Delta = UnitConverter.ConvertToDiu(0.01, MeasurementUnit.Points);

        /// <summary>
        /// Smallest cell, 20 mm square. It is also the cell size used when working out how many
        /// cells and how much margin can fit on the page.
        /// </summary>
        private static readonly Size MinimumMinCellSize = new Size(
            UnitConverter.ConvertToDiu(20, MeasurementUnit.Millimeters), 
            UnitConverter.ConvertToDiu(20, MeasurementUnit.Millimeters));

        /// <summary>
        /// Minimum gaps between cells. They enter the limits on counts, margins and cell size; the
        /// actual spacing is derived from leftover space and raised to these values when it falls
        /// below them.
        /// </summary>
        private static readonly double MinimumHorizontalSpacing = UnitConverter.ConvertToDiu(
            3, MeasurementUnit.Millimeters);

        private static readonly double MinimumVerticalSpacing = UnitConverter.ConvertToDiu(
            3, MeasurementUnit.Millimeters);

        /// <summary>
        /// Source of the page size, orientation and minimum margins; both of its change events lead
        /// back into this class.
        /// </summary>
        private readonly IPrinterSettings printerSettings;

        private int columns;
        private int rows;

        /// <summary>
        /// Upper bounds for Columns and Rows: how many minimum cells with minimum spacing fit
        /// between the printer's minimum margins.
        /// </summary>
        private int maxColumns;
        private int maxRows;

        private bool rotateToFit;
        private bool cropToFill;

        /// <summary>
        /// Current cell size, with width in X and height in Y.
        /// </summary>
        private Point cellSize;
        private Size maxCellSize;

        private double horizontalSpacing;
        private double verticalSpacing;

        /// <summary>
        /// Page size already turned to the current orientation. Both stay zero until a
        /// synchronization finds a selected page size.
        /// </summary>
        private double pageHeight;
        private double pageWidth;
        /// <summary>
        /// Last orientation seen. It starts as the enum default, Unknown, so the first
        /// synchronization is never treated as a rotation.
        /// </summary>
        private PageOrientation pageOrientation;

        /// <summary>
        /// minMargin holds the printer's minimum per side. Each side of maxMargin is what the page
        /// leaves for that side when the smallest grid and the opposite minimum margin are placed.
        /// </summary>
        private Thickness minMargin;
        private Thickness maxMargin;

        private readonly Settings defaultSettings;

        /// <summary>
        /// User margins. The setters and validators keep each one within its own side's min and
        /// max.
        /// </summary>
        private double marginLeft;
        private double marginRight;
        private double marginTop;
        private double marginBottom;

        #endregion

        public LayoutSettings(IPrinterSettings printerSettings)
            : this(Settings.Default, printerSettings)
        {}

        /// <summary>
        /// The grid is seeded as 1 x 1 with the minimum cell while the page size is still zero.
        /// These steps only need the fields, which is why printerSettings can be assigned
        /// afterwards. The real page then arrives through the final synchronization.
        /// </summary>
        internal LayoutSettings(Settings settings, IPrinterSettings printerSettings)
        {
            defaultSettings = settings;

            marginLeft = marginRight = marginTop = marginBottom = 0;

            minMargin = new Thickness();
            maxMargin = new Thickness();

            // maxCellSize starts as (0,0), so this setter runs and also clamps the still-zero cell
            // size up to the minimum.
            MaxCellSize = MinCellSize;

            cellSize = new Point(MaxCellSize.Width, MaxCellSize.Height);

            MaxColumns = 1;
            MaxRows = 1;

            Columns = 1;
            Rows = 1;

            CalculateHorizontalSpacing();
            CalculateVerticalSpacing();

            this.printerSettings = printerSettings;
            // Subscribing before the first synchronization means any later printer change goes
            // through the same recalculation.
            this.printerSettings.MarginChanged += PrinterMarginChanged;
            this.printerSettings.SelectedPageSizeChanged += PrinterSelectedPageSizeChanged;

            SynchronizeWithPrinterSettings();
        }

        public event Action CellSizeChanged;
        public event Action LayoutChanged;
        public event Action MarginChanged;

        private void RaiseEvent(Action action)
        {
            if (action != null)
            {
                action();
            }
        }

        #region Layout Interfaces Members

        public int Columns
        {
            get { return columns; }
            set
            {                
                // Counts outside 1 to MaxColumns are clamped: with MaxColumns 8, setting 12 stores
                // 8 and setting 0 stores 1.
                var newValue = MathHelper.Clamp(value, 1, MaxColumns);

                if (columns != newValue)
                {                    
                    columns = newValue;

                    // Max margins depend on the column count, so they are recomputed and the
                    // margins revalidated first. Only then is the largest cell width worked out,
                    // since it uses those margins. The validators return false when they changed
                    // something, which is why the negation raises MarginChanged.
                    CalculateMaxMargin();

                    if (!ValidateHorizontalMargins())
                    {
                        RaiseEvent(MarginChanged);           
                    }

                    if (CalculateMaxCellWidth())
                    {
                        RaiseEvent(CellSizeChanged);
                    }

                    RaiseEvent(LayoutChanged);
                }
            }
        }

        public int Rows
        {
            get { return rows; }
            set
            {
                // Same sequence as Columns, on the vertical axis with the top and bottom margins.
                var newValue = MathHelper.Clamp(value, 1, MaxRows);

                if (rows != newValue)
                {                    
                    rows = newValue;

                    CalculateMaxMargin();

                    if (!ValidateVerticalMargins())
                    {
                        RaiseEvent(MarginChanged);    
                    }

                    if (CalculateMaxCellHeight())
                    {
                        RaiseEvent(CellSizeChanged);
                    }

                    RaiseEvent(LayoutChanged);
                }
            }
        }

        public int MaxColumns
        {
            get
            {
                return maxColumns;
            }
            set
            {                
                // Only raises the bound and reports the change; a current Columns above a lowered
                // bound is clamped separately by ValidateColumns.
                var newValue = Math.Max(1, value);

                if (maxColumns != newValue)
                {                    
                    maxColumns = newValue;

                    RaiseEvent(LayoutChanged);
                }
            }
        }

        public int MaxRows
        {
            get
            {
                return maxRows;
            }
            set
            {                
                var newValue = Math.Max(1, value);

                if (maxRows != newValue)
                {                   
                    maxRows = newValue;

                    RaiseEvent(LayoutChanged);
                }
            }
        }

        public bool RotateToFit
        {
            get
            {
                return rotateToFit;
            }
            set
            {
                if (rotateToFit != value)
                {
                    rotateToFit = value;
                    RaiseEvent(LayoutChanged);
                }
            }
        }

        public bool CropToFill
        {
            get
            {
                return cropToFill;
            }
            set
            {
                if (cropToFill != value)
                {
                    cropToFill = value;
                    RaiseEvent(LayoutChanged);
                }
            }
        }

        #endregion

        #region Margin Interfaces Members

        public double MarginLeft
        {
            get { return marginLeft; }
            set
            {
                // The value is clamped to this side's own range first; the pair constraint is
                // handled in the next step.
                var newValue = MathHelper.Clamp(value, minMargin.Left, maxMargin.Left);

                if (!MathHelper.IsEqualTo(newValue, marginLeft, Epsilon))
                {                  
                    marginLeft = newValue;

                    // Keeps left plus right within the page width minus the smallest grid. For a
                    // 210 mm page with one column the limit is 190 mm: setting left to 150 with
                    // right at 50 sends 40 through the MarginRight setter. That nested setter
                    // raises MarginChanged too.
                    UpdateRightMargin();

                    CalculateMaxCellWidth();

                    RaiseEvent(MarginChanged);
                }
            }
        }

        public double MarginRight
        {
            get { return marginRight; }
            set
            {
                var newValue = MathHelper.Clamp(value, minMargin.Right, maxMargin.Right);

                if (!MathHelper.IsEqualTo(newValue, marginRight, Epsilon))
                {                   
                    marginRight = newValue;

                    UpdateLeftMargin();

                    CalculateMaxCellWidth();

                    RaiseEvent(MarginChanged);
                }
            }
        }

        public double MarginTop
        {
            get { return marginTop; }
            set
            {
                // Top and bottom mirror the left and right pair, with row counts and page height.
                var newValue = MathHelper.Clamp(value, minMargin.Top, maxMargin.Top);

                if (!MathHelper.IsEqualTo(newValue, marginTop, Epsilon))
                {                    
                    marginTop = newValue;

                    UpdateBottomMargin();

                    CalculateMaxCellHeight();

                    RaiseEvent(MarginChanged);
                }
            }
        }

        public double MarginBottom
        {
            get { return marginBottom; }
            set
            {
                var newValue = MathHelper.Clamp(value, minMargin.Bottom, maxMargin.Bottom);

                if (!MathHelper.IsEqualTo(newValue, marginBottom, Epsilon))
                {                    
                    marginBottom = newValue;

                    UpdateTopMargin();

                    CalculateMaxCellHeight();

                    RaiseEvent(MarginChanged);
                }
            }
        }

        public Thickness MinMargin
        {
            get { return minMargin; }
            set
            {
                // The Thickness parts are passed in the handler's left, top, right, bottom order.
                // Setting it therefore re-derives counts, margins and cell limits exactly as a
                // printer margin change does.
                PrinterMarginChanged(value.Left, value.Top, value.Right, value.Bottom);
            }
        }

        public Thickness MaxMargin
        {
            // Read-only here; it is recomputed by CalculateMaxMargin whenever the counts, page or
            // minimum margins change.
            get { return maxMargin; }
        }

        #endregion

        #region Cell Size Interfaces Members

        public double CellWidth
        {
            get { return cellSize.X; }
            set
            {
                // Clamped between the fixed minimum and the current maximum. Horizontal spacing is
                // then recomputed because it is whatever the row width leaves after the cells.
                var newValue = MathHelper.Clamp(value, MinCellSize.Width, maxCellSize.Width);

                if (!MathHelper.IsEqualTo(newValue, cellSize.X, Epsilon))
                {                    
                    cellSize.X = newValue;

                    CalculateHorizontalSpacing();

                    RaiseEvent(CellSizeChanged);
                }
            }
        }

        public double CellHeight
        {
            get { return cellSize.Y; }
            set
            {
                var newValue = MathHelper.Clamp(value, MinCellSize.Height, maxCellSize.Height);

                if (!MathHelper.IsEqualTo(newValue, cellSize.Y, Epsilon))
                {                   
                   cellSize.Y = newValue;

                   CalculateVerticalSpacing();

                   RaiseEvent(CellSizeChanged);
                }
            }
        }

        public Size MinCellSize
        {
            get { return MinimumMinCellSize; }
        }

        public Size MaxCellSize
        {
            get { return maxCellSize; }
            set
            {
                // Assigning a new maximum clamps the cell size fields directly, without their
                // setters, and raises a single CellSizeChanged.
                if (value != MaxCellSize)
                {                    
                    maxCellSize = value;
                    
                    ValidateCellHeight();
                    ValidateCellWidth();

                    RaiseEvent(CellSizeChanged);
                }
            }
        }

        public double MinHorizontalSpacing
        {
            get { return MinimumHorizontalSpacing; }
        }

        public double MinVerticalSpacing
        {
            get { return MinimumVerticalSpacing; }
        }

        #endregion

        #region Layout Spacing Interface Members

        public double HorizontalSpacing
        {
            get { return horizontalSpacing; }
            set
            {
                // Any value below the minimum is stored as the minimum. That includes zero or
                // negative results from CalculateHorizontalSpacing, such as a single column whose
                // cell is at its maximum. No event is raised.
                var newValue = Math.Max(value, MinHorizontalSpacing);

                if (!MathHelper.IsEqualTo(newValue, horizontalSpacing, Epsilon))
                {                    
                    horizontalSpacing = newValue;

                    if (Columns > 1 && horizontalSpacing < MinHorizontalSpacing)
                    {
                        horizontalSpacing = MinHorizontalSpacing;
                    }
                }
            }
        }

        public double VerticalSpacing
        {
            get { return verticalSpacing; }
            set
            {
                // Vertical counterpart of HorizontalSpacing, with the same raise-to-minimum rule.
                var newValue = Math.Max(value, MinVerticalSpacing);

                if (!MathHelper.IsEqualTo(newValue, verticalSpacing, Epsilon))
                {                    
                    verticalSpacing = newValue;

                    if (Rows > 1 && verticalSpacing < MinVerticalSpacing)
                    {
                        verticalSpacing = MinVerticalSpacing;
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Counts are assigned before margins because the counts determine the max margins that the
        /// margin setters clamp against. Loaded counts above the page's maximum are reduced by the
        /// Columns and Rows setters.
        /// </summary>
        public void LoadSettings()
        {
            Columns = defaultSettings.Columns;
            Rows = defaultSettings.Rows;

            MarginLeft = defaultSettings.Margins.Left;
            MarginTop = defaultSettings.Margins.Top;
            MarginRight = defaultSettings.Margins.Right;
            MarginBottom = defaultSettings.Margins.Bottom;

            // A zero or negative stored size leaves the current cell size in place.
            if (defaultSettings.CellSize.Height > 0 && defaultSettings.CellSize.Width > 0)
            {
                // Assigned directly to avoid the setter clamps. The calls below then bring the
                // values back within range.
                cellSize.X = defaultSettings.CellSize.Width;
                cellSize.Y = defaultSettings.CellSize.Height;
            }

            RotateToFit = defaultSettings.RotateToFit;
            CropToFill = defaultSettings.CropToFill;

            CalculateMaxCellWidth();
            CalculateMaxCellHeight();           

            // CalculateMaxCell* clamp only when the maximum moves, which the margin setters may
            // already have done, so the loaded size is clamped and its spacing derived here too.
            ValidateCellWidth();
            ValidateCellHeight();
            CalculateHorizontalSpacing();
            CalculateVerticalSpacing();
        }

        /// <summary>
        /// Copies the current values into the settings object without calling Save on it.
        /// </summary>
        public void SaveSettings()
        {
            defaultSettings.Rows = Rows;
            defaultSettings.Columns = Columns;
            defaultSettings.Margins = new Thickness(marginLeft, marginTop, marginRight, marginBottom);
            defaultSettings.CellSize = new Size(cellSize.X, cellSize.Y);
            defaultSettings.RotateToFit = RotateToFit;
            defaultSettings.CropToFill = CropToFill;
        }

        private void PrinterSelectedPageSizeChanged()
        {
            SynchronizeWithPrinterSettings(); 
        }

        /// <summary>
        /// Runs once at construction and again on every page size change.
        /// </summary>
        private void SynchronizeWithPrinterSettings()
        {
            // Without a selected page size nothing is touched, and the previous page dimensions
            // stay in use.
            if (printerSettings.SelectedPageSize == null)
            {
                return;
            }

            // A rotation counts only when both the previous and the new orientation are known and
            // they differ.
            var hasOrientationChanged = printerSettings.SelectedPageOrientation != PageOrientation.Unknown
                 && pageOrientation != PageOrientation.Unknown
                 && pageOrientation != printerSettings.SelectedPageOrientation;

            pageOrientation = printerSettings.SelectedPageOrientation;

            // Every orientation other than Portrait takes the page size with height and width
            // swapped.
            if (printerSettings.SelectedPageOrientation == PageOrientation.Portrait)
            {
                pageWidth = printerSettings.SelectedPageSize.Width.GetValueOrDefault();
                pageHeight = printerSettings.SelectedPageSize.Height.GetValueOrDefault();
            }
            else
            {
                pageWidth = printerSettings.SelectedPageSize.Height.GetValueOrDefault();
                pageHeight = printerSettings.SelectedPageSize.Width.GetValueOrDefault();
            }
   
            if (hasOrientationChanged)
            {              
                // The fields are swapped directly so the grid turns with the page, without the
                // setters' recalculations and events firing midway.
                var tmp = rows;
                rows = columns;
                columns = tmp;
            }
          
            // The order follows the dependencies: count limits come from the new page, then the
            // counts are clamped. Max cell sizes follow, as they depend on counts and margins,
            // then max margins, which depend on counts, and finally the margins themselves.
            CalculateMaxRowCount();
            CalculateMaxColumnCount();
          
            ValidateRows();
            ValidateColumns();
         
            CalculateMaxCellWidth();
            CalculateMaxCellHeight();         
            CalculateMaxMargin();
         
            ValidateHorizontalMargins();
            ValidateVerticalMargins();

            if (hasOrientationChanged)
            {
                // After a rotation the cell is reset to fill the new maximum in both directions.
                cellSize.X = MaxCellSize.Width;
                cellSize.Y = maxCellSize.Height;
            }
          
            CalculateHorizontalSpacing();
            CalculateVerticalSpacing();

            // All three events fire here unconditionally, even when nothing changed.
            RaiseEvent(MarginChanged);
            RaiseEvent(CellSizeChanged);
            RaiseEvent(LayoutChanged);
        }

        /// <summary>
        /// Clamps the field without events; returns false only when it had to change the value.
        /// </summary>
        private bool ValidateRows()
        {
            var newRows = MathHelper.Clamp(rows, 1, MaxRows);

            if (newRows != rows)
            { 
                rows = newRows;
                return false;
            }

            return true;
        }

        private bool ValidateColumns()
        {
            var newColumns = MathHelper.Clamp(columns, 1, MaxColumns);

            if (newColumns != columns)
            {
                columns = newColumns;
                return false;
            }
            
            return true;
        }    

        /// <summary>
        /// Shared handler for the printer's margin event and the MinMargin setter; the arguments
        /// become the new lower bounds per side.
        /// </summary>
        private void PrinterMarginChanged(double left, double top, double right, double bottom)
        {
            minMargin.Left = left;
            minMargin.Top = top;
            minMargin.Right = right;
            minMargin.Bottom = bottom;
            
            CalculateMaxRowCount();
            CalculateMaxColumnCount();
         
            // The non-short-circuit | makes both counts get clamped even when the first one
            // already changed.
            if (!ValidateRows() | !ValidateColumns())
            {
                RaiseEvent(LayoutChanged);
            }
            
            CalculateMaxMargin();
         
            // Again | so that both axes are validated. Counts were settled above, so the max
            // margins used here reflect them.
            if (!ValidateHorizontalMargins() | !ValidateVerticalMargins())
            {
                RaiseEvent(MarginChanged);
            }
            
            // Results are ignored; the MaxCellSize and cell setters used inside raise
            // CellSizeChanged themselves.
            CalculateMaxCellWidth();
            CalculateMaxCellHeight();
        }

        private bool CalculateMaxCellHeight()
        {
            bool cellHeightModified = false;
            // Page height minus minimum gaps and both margins, shared by the rows, but never below
            // the minimum cell. Example: 297 mm, 2 rows and 10 mm margins give (297 - 3 - 20) / 2
            // = 137 mm.
            var maxHeight = Math.Max(MinCellSize.Height, (pageHeight - (Rows - 1) * MinVerticalSpacing - marginTop - marginBottom) / Rows);

            if (!MathHelper.IsEqualTo(maxHeight, maxCellSize.Height, Epsilon))
            {
                var oldMaxHeight = MaxCellSize.Height;

                MaxCellSize = new Size(MaxCellSize.Width, maxHeight);

                // The MaxCellSize setter has already clamped a cell that no longer fits. What this
                // branch adds is that a cell sitting at the old maximum, within Delta, follows the
                // new one: a 130 mm cell with the maximum growing from 130 to 137 mm becomes 137
                // mm, and only then true is returned.
                if (CellHeight > MaxCellSize.Height || MathHelper.IsEqualTo(oldMaxHeight, CellHeight, Delta))
                {
                    CellHeight = MaxCellSize.Height;
                    cellHeightModified = true;
                }

                CalculateVerticalSpacing();
            }

            return cellHeightModified;
        }

        private bool CalculateMaxCellWidth()
        {
            var cellWidthModified = false;
            
            // Same rule as the height across columns: 210 mm, 2 columns and 10 mm margins give
            // (210 - 3 - 20) / 2 = 93.5 mm.
            var maxWidth = Math.Max(MinCellSize.Width, (pageWidth - (Columns - 1) * MinHorizontalSpacing - marginLeft - marginRight) / Columns);

            if (!MathHelper.IsEqualTo(maxWidth, maxCellSize.Width, Epsilon))
            {
                var oldMaxWidth = MaxCellSize.Width;

                MaxCellSize = new Size(maxWidth, maxCellSize.Height);

                if (CellWidth > MaxCellSize.Width || MathHelper.IsEqualTo(oldMaxWidth, CellWidth, Delta))
                {
                    CellWidth = MaxCellSize.Width;
                    cellWidthModified = true;
                }

                CalculateHorizontalSpacing();
            }

            return cellWidthModified;
        }

        private void CalculateMaxRowCount()
        {
            // Counts one minimum cell, then as many more cell-plus-gap steps as fit, using the
            // printer's minimum margins rather than the user's. Example: 297 mm high with 5 mm
            // minimums gives floor(267 / 23) + 1 = 12 rows. A page of zero size still yields 1.
            var r = Math.Floor((pageHeight - MinCellSize.Height - minMargin.Top -
                minMargin.Bottom) / (MinCellSize.Height + MinVerticalSpacing)) + 1;
            
            MaxRows = Math.Max(1, (int)r);
        }

        private void CalculateMaxColumnCount()
        {
            var c = Math.Floor((pageWidth - MinCellSize.Width - minMargin.Left -
                minMargin.Right) / (MinCellSize.Width + MinHorizontalSpacing)) + 1;
            
            MaxColumns = Math.Max(1, (int)c);
        }

        private void CalculateHorizontalSpacing()
        {
            if (Columns > 1)
            {
                // Leftover width shared by the gaps: 210 mm, 10 mm margins and two 90 mm cells
                // give (210 - 20 - 180) / 1 = 10 mm.
                HorizontalSpacing = (pageWidth - marginLeft - marginRight - cellSize.X * Columns) / (Columns - 1);
            }
            else
            {
                // With one column there is no gap, so the value is the slack between the maximum
                // and the actual cell width; the setter raises it to the minimum.
                HorizontalSpacing = MaxCellSize.Width - cellSize.X;
            }
        }

        private void CalculateVerticalSpacing()
        {
            if (Rows > 1)
            {
                VerticalSpacing = (pageHeight - marginTop - marginBottom - cellSize.Y * Rows) / (Rows - 1);
            }
            else
            {
                VerticalSpacing = MaxCellSize.Height - cellSize.Y;
            }
        }

        private void CalculateMaxMargin()
        {
            // Each side may grow until only the smallest grid and the opposite printer minimum
            // remain. Example: 210 mm wide, 2 columns and 5 mm minimums give 210 - 23 - 20 - 5 =
            // 162 mm. The result is floored at 0.
            maxMargin.Left = Math.Max(0, pageWidth - (Columns - 1) *
                (MinCellSize.Width + MinHorizontalSpacing) - MinCellSize.Width - minMargin.Right);
            
            maxMargin.Right = Math.Max(0, pageWidth - (Columns - 1) *
                (MinCellSize.Width + MinHorizontalSpacing) - MinCellSize.Width - minMargin.Left);
            
            maxMargin.Top = Math.Max(0, pageHeight - (Rows - 1) *
                (MinCellSize.Height + MinVerticalSpacing) - MinCellSize.Height - minMargin.Bottom);
            
            maxMargin.Bottom = Math.Max(0, pageHeight - (Rows - 1) *
                (MinCellSize.Height + MinVerticalSpacing) - MinCellSize.Height - minMargin.Top);
        }

        private void UpdateLeftMargin()
        {
            // The width that the smallest grid needs; what is left of the page bounds the sum of
            // both margins.
            var minWidth = (Columns - 1) * (MinCellSize.Width + MinHorizontalSpacing) + MinCellSize.Width;
            
            var maxMarginLeft = pageWidth - minWidth;
    
            // Only the left margin is moved, to whatever the right margin leaves of that limit,
            // clamped to the left side's own range.
            if (marginLeft + marginRight > maxMarginLeft)
            {
                var newLeft = MathHelper.Clamp(maxMarginLeft - marginRight, minMargin.Left, maxMargin.Left);
                
                MarginLeft = newLeft;
            }
        }

        private void UpdateRightMargin()
        {
            var minWidth = (Columns - 1) * (MinCellSize.Width + MinHorizontalSpacing) + MinCellSize.Width;

            var maxMarginRight = pageWidth - minWidth;
           
            if (marginLeft + marginRight > maxMarginRight)
            {
                var newRight = MathHelper.Clamp(maxMarginRight - marginLeft, minMargin.Right, maxMargin.Right);
                
                MarginRight = newRight;
            }
        }

        private void UpdateTopMargin()
        {
            var minHeight = (Rows - 1) * (MinCellSize.Height + MinVerticalSpacing) + MinCellSize.Height;
            var maxMarginTop = pageHeight - minHeight;

            if (marginTop + marginBottom > maxMarginTop)
            {
                var newTop = MathHelper.Clamp(maxMarginTop - marginBottom, minMargin.Top, maxMargin.Top);
                
                MarginTop = newTop;
            }
        }

        private void UpdateBottomMargin()
        {
            var minHeight = (Rows - 1) * (MinCellSize.Height + MinVerticalSpacing) + MinCellSize.Height;
            var maxMarginBottom = pageHeight - minHeight;
      
            if (marginTop + marginBottom > maxMarginBottom)
            {
                var newBottom = MathHelper.Clamp(maxMarginBottom - marginTop, minMargin.Bottom, maxMargin.Bottom);
                
                MarginBottom = newBottom;
            }
        }

        private bool ValidateHorizontalMargins()
        {
            var modified = false;

            var newLeft = MathHelper.Clamp(marginLeft, minMargin.Left, maxMargin.Left);
            var newRight = MathHelper.Clamp(marginRight, minMargin.Right, maxMargin.Right);

            if (!MathHelper.IsEqualTo(newLeft, marginLeft, Epsilon))
            {               
                marginLeft = newLeft;
                modified = true;
            }

            if (!MathHelper.IsEqualTo(newRight, marginRight, Epsilon))
            {
                marginRight = newRight;
                modified = true;
            }

            // The sum of both margins is capped at maxMargin.Left, and any excess comes off the
            // right margin, which is then clamped to its own range. Example: a cap of 162 mm with
            // left 100 and right 80 leaves the right at 62 mm.
            var total = marginLeft + marginRight;
            
            if (total > maxMargin.Left)
            {    
                marginRight += maxMargin.Left - total;
                marginRight = MathHelper.Clamp(marginRight, minMargin.Right, maxMargin.Right);
                
                modified = true;
            }
            
            // True means the margins were already valid and nothing was changed.
            return !modified;
        }

        private bool ValidateVerticalMargins()
        {
            var modified = false;
         
            var newTop = MathHelper.Clamp(marginTop, minMargin.Top, maxMargin.Top);
            var newBottom = MathHelper.Clamp(marginBottom, minMargin.Bottom, maxMargin.Bottom);
         
            if (!MathHelper.IsEqualTo(newTop, marginTop, Epsilon))
            {
                marginTop = newTop;
                modified = true;
            }

            if (!MathHelper.IsEqualTo(newBottom, marginBottom, Epsilon))
            {
                marginBottom = newBottom;
                modified = true;
            }
       
            var total = marginTop + marginBottom;
       
            if (total > maxMargin.Top)
            {
                marginBottom += maxMargin.Top - total;
                marginBottom = MathHelper.Clamp(marginBottom, minMargin.Bottom, maxMargin.Bottom);
                modified = true;
            }
       
            return !modified;
        }

        private bool ValidateCellWidth()
        {
            // Clamps the field directly, so neither spacing nor events are updated here; callers
            // recompute spacing when they need it.
            var newCellWidth = MathHelper.Clamp(cellSize.X, MinCellSize.Width, maxCellSize.Width);

            if (!MathHelper.IsEqualTo(newCellWidth, cellSize.X, Epsilon))
            {
                cellSize.X = newCellWidth;
                return false;
            }
         
            return true;
        }

        private bool ValidateCellHeight()
        {
            var newCellHeight = MathHelper.Clamp(cellSize.Y, MinCellSize.Height, maxCellSize.Height);

            if (!MathHelper.IsEqualTo(newCellHeight, cellSize.Y, Epsilon))
            {
                cellSize.Y = newCellHeight;
                return false;
            }
          
            return true;
        }
    }
}
