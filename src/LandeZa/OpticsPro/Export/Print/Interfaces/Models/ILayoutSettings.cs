/*
 * Describes a grid of image cells on the page, with rows, columns, margins, cell size and spacing,
 * most bounded by minimum and maximum limits. It raises separate events when the cells, the layout
 * or the margins change.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    using System;
    using System.Windows;

    /// <summary>
    /// Interface defining the print layout settings.
    /// </summary>
    public interface ILayoutSettings : ISettingsBase
    {
        /// <summary>
        /// Event that is raised when cell width or height is changed.
        /// </summary>
        event Action CellSizeChanged;

        /// <summary>
        /// Event that is raised when the number of columns and/or rows is changed.
        /// </summary>
        event Action LayoutChanged;

        /// <summary>
        /// Event that is raised when the print margins are changed.
        /// </summary>
        event Action MarginChanged;

        /// <summary>
        /// Gets or sets the number of columns.
        /// </summary>
        int Columns { get; set; }

        /// <summary>
        /// Gets or sets the number of rows.
        /// </summary>
        int Rows { get; set; }

        /// <summary>
        /// Gets or sets the maximum number of columns (based on chosen page size and margins).
        /// </summary>
        int MaxColumns { get; set; }

        /// <summary>
        /// Gets or sets the maximum number of rows (based on chosen page size and margins). 
        /// </summary>
        int MaxRows { get; set; }

        /// <summary>
        /// Gets or sets a value to auto rotate the image.
        /// If an image's orientation is portrait, rotate the page layout to Landscape.
        /// If an image orientation in landscape, rotate the page layout to Portrait.
        /// </summary>
        bool RotateToFit { get; set; }

        /// <summary>
        /// Gets or sets a value to crop the image to fit the cell.
        /// </summary>
        bool CropToFill { get; set; }

        /// <summary>
        /// Gets or sets the left margin.
        /// </summary>
        double MarginLeft { get; set; }

        /// <summary>
        /// Gets or sets the top margin.
        /// </summary>
        double MarginTop { get; set; }

        /// <summary>
        /// Gets or sets the right margin.
        /// </summary>
        double MarginRight { get; set; }

        /// <summary>
        /// Gets or sets the bottom margin.
        /// </summary>
        double MarginBottom { get; set; }

        /// <summary>
        /// Gets or sets the minimum margin.
        /// </summary>
        Thickness MinMargin { get; set; }

        /// <summary>
        /// Gets the maximum margin.
        /// </summary>
        Thickness MaxMargin { get; }

        /// <summary>
        /// Gets or sets the width of the cells.
        /// </summary>
        double CellWidth { get; set; }

        /// <summary>
        /// Gets or sets the height of the cells.
        /// </summary>
        double CellHeight { get; set; }

        /// <summary>
        /// Gets the minimum cell size.
        /// </summary>
        Size MinCellSize { get; }

        /// <summary>
        /// Gets or sets the maximum cell size.
        /// It will be updated after each page size or margin update. 
        /// </summary>
        Size MaxCellSize { get; set; }

        /// <summary>
        /// Gets the minimum horizontal spacing between cells.
        /// </summary>
        double MinHorizontalSpacing { get; }

        /// <summary>
        /// Gets the minimum vertical spacing between cells.
        /// </summary>
        double MinVerticalSpacing { get; }

        /// <summary>
        /// Gets the horizontal spacing between cells. 
        /// Spacing has only getters, so nothing in this contract writes it directly; callers only
        /// read it back.
        /// </summary>
        double HorizontalSpacing { get; }

        /// <summary>
        /// Gets the vertical spacing between cells.
        /// </summary>
        double VerticalSpacing { get; }
    }
}
