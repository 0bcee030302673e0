/*
 * Describes a grid of image cells on the page, with rows, columns, margins, cell size and spacing,
 * most bounded by minimum and maximum limits. It raises separate events when the cells, the layout
 * or the margins change.
 */
using System;
using System.Windows;

namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public interface ILayoutSettings : ISettingsBase
    {
        event Action CellSizeChanged;
        event Action LayoutChanged;
        event Action MarginChanged;

        int Columns { get; set; }
        int Rows { get; set; }

        int MaxColumns { get; set; }
        int MaxRows { get; set; }

        bool RotateToFit { get; set; }
        bool CropToFill { get; set; }

        double MarginLeft { get; set; }
        double MarginTop { get; set; }
        double MarginRight { get; set; }
        double MarginBottom { get; set; }

        Thickness MinMargin { get; set; }
        Thickness MaxMargin { get; }

        double CellWidth { get; set; }
        double CellHeight { get; set; }

        System.Windows.Size MinCellSize { get; }
        System.Windows.Size MaxCellSize { get; set; }

        double MinHorizontalSpacing { get; }
        double MinVerticalSpacing { get; }

        /// <summary>
        /// Spacing has only getters, so nothing in this contract writes it directly; callers only
        /// read it back.
        /// </summary>
        double HorizontalSpacing { get; }
        double VerticalSpacing { get; }
    }
}
