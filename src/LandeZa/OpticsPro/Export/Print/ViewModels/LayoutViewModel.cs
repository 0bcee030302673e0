/*
 * Presents print layout settings from an ILayoutSettings model for binding, converting every
 * length between the model's Diu values and the chosen MeasurementUnit. Getters read the model and
 * convert out through UnitConverter. Model-backed setters convert in, write to the model and raise
 * no notification themselves. The model's MarginChanged, CellSizeChanged and LayoutChanged events
 * are forwarded as PropertyChanged for the affected properties; they are subscribed in the
 * constructor and removed in Cleanup. Changing the unit re-raises every length property, and
 * Cleanup stores the unit in application settings so the next instance starts with it.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
  using System;

  using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
  using LandeZa.OpticsPro.Export.Print.Properties;
  using LandeZa.OpticsPro.Export.Print.Utils;

  using DxONET.ViewModel;

  internal class LayoutViewModel : ViewModelBase
  {
  #region Fields (2)

    /// <summary>
    /// Source of every value shown; this view model keeps no copies, so each getter reads the
    /// model's current state.
    /// </summary>
    private readonly ILayoutSettings model;
    /// <summary>
    /// Display unit that every length property converts through, read at call time by
    /// ConvertFromDiu and ConvertToDiu.
    /// </summary>
    private MeasurementUnit measurementUnit;

    #endregion Fields

    #region Constructors (1)

    public LayoutViewModel(ILayoutSettings layoutModel)
    {
      if (layoutModel == null) throw new ArgumentNullException("layoutModel");
      this.model = layoutModel;
      // Restores the unit stored by an earlier Cleanup; the enum cast accepts any stored int as
      // is. If it equals the field's default value, the setter's equality check skips the refresh,
      // and no one can be listening to a new instance yet anyway.
      this.MeasurementUnit = (MeasurementUnit)Settings.Default.MarginUnits;

      // The model holds these delegates, and through them this instance, until Cleanup removes
      // them.
      this.model.MarginChanged += this.MarginChanged;
      this.model.CellSizeChanged += this.CellSizeChanged;
      this.model.LayoutChanged += this.LayoutChanged;
    }

    #endregion Constructors

    #region Properties (35)

    /// <summary>
    /// Rows and Columns setters pass values straight to the model without raising PropertyChanged;
    /// the view sees the result only when the model fires LayoutChanged, which re-raises both along
    /// with MaxColumns and MaxRows.
    /// </summary>
    public int Columns
    {
      get
      {
        return this.model.Columns;
      }
      set
      {
        this.model.Columns = value;
      }
    }

    public int Rows
    {
      get
      {
        return this.model.Rows;
      }
      set
      {
        this.model.Rows = value;
      }
    }

    public int MaxColumns
    {
      get
      {
        return this.model.MaxColumns;
      }
    }

    public int MaxRows
    {
      get
      {
        return this.model.MaxRows;
      }
    }

    public bool RotateToFit
    {
      get
      {
        return this.model.RotateToFit;
      }
      set
      {
        this.model.RotateToFit = value;
      }
    }
    public bool CropToFill
    {
      get
      {
        return this.model.CropToFill;
      }
      set
      {
        this.model.CropToFill = value;
      }
    }

    public MeasurementUnit MeasurementUnit
    {
      get
      {
        return this.measurementUnit;
      }
      set
      {
        // The equality check stops reassigning the same unit from raising a full refresh of all
        // unit-dependent properties.
        if (value != this.MeasurementUnit)
        {
          this.measurementUnit = value;
          // The model values are unchanged but now convert differently, so every converted
          // property must be re-raised for bindings to show the new numbers.
          this.RefreshMetricProperties();
        }
      }
    }

    /// <summary>
    /// Margins convert both ways but are not rounded, unlike the cell sizes. A typed value is
    /// converted to Diu in the setter, and the getter converts the model's stored value back with
    /// whatever unit is current at that moment.
    /// </summary>
    public double MarginLeft
    {
      get
      {
        return this.ConvertFromDiu(this.model.MarginLeft);
      }
      set
      {
        this.model.MarginLeft = this.ConvertToDiu(value);
      }
    }

    public double MarginTop
    {
      get
      {
        return this.ConvertFromDiu(this.model.MarginTop);
      }
      set
      {
        this.model.MarginTop = this.ConvertToDiu(value);
      }
    }

    public double MarginRight
    {
      get
      {
        return this.ConvertFromDiu(this.model.MarginRight);
      }
      set
      {
        this.model.MarginRight = this.ConvertToDiu(value);
      }
    }

    public double MarginBottom
    {
      get
      {
        return this.ConvertFromDiu(this.model.MarginBottom);
      }
      set
      {
        this.model.MarginBottom = this.ConvertToDiu(value);
      }
    }

    /// <summary>
    /// Margin bounds are read-only, converted the same way as the margins, and raised together with
    /// them on MarginChanged and on a unit change.
    /// </summary>
    public double MinMarginLeft
    {
      get
      {
        return this.ConvertFromDiu(this.model.MinMargin.Left);
      }
    }

    public double MinMarginTop
    {
      get
      {
        return this.ConvertFromDiu(this.model.MinMargin.Top);
      }
    }

    public double MinMarginRight
    {
      get
      {
        return this.ConvertFromDiu(this.model.MinMargin.Right);
      }
    }

    public double MinMarginBottom
    {
      get
      {
        return this.ConvertFromDiu(this.model.MinMargin.Bottom);
      }
    }

    public double MaxMarginLeft
    {
      get
      {
        return this.ConvertFromDiu(this.model.MaxMargin.Left);
      }
    }

    public double MaxMarginTop
    {
      get
      {
        return this.ConvertFromDiu(this.model.MaxMargin.Top);
      }
    }

    public double MaxMarginRight
    {
      get
      {
        return this.ConvertFromDiu(this.model.MaxMargin.Right);
      }
    }

    public double MaxMarginBottom
    {
      get
      {
        return this.ConvertFromDiu(this.model.MaxMargin.Bottom);
      }
    }

    /// <summary>
    /// The value is rounded to two decimals for display only, while the setter stores the unrounded
    /// conversion. For example, a converted width of 2.346 shows as 2.35, and the model keeps its
    /// own value.
    /// </summary>
    public double CellSizeWidth
    {
      get
      {
        return Math.Round(this.ConvertFromDiu(this.model.CellWidth), 2);
      }
      set
      {
        this.model.CellWidth = this.ConvertToDiu(value);
      }
    }

    public double CellSizeHeight
    {
      get
      {
        return Math.Round(this.ConvertFromDiu(this.model.CellHeight), 2);
      }
      set
      {
        this.model.CellHeight = this.ConvertToDiu(value);
      }
    }

    public double MinCellSizeWidth
    {
      get
      {
        return Math.Round(this.ConvertFromDiu(this.model.MinCellSize.Width), 2);
      }
    }

    public double MinCellSizeHeight
    {
      get
      {
        return Math.Round(this.ConvertFromDiu(this.model.MinCellSize.Height), 2);
      }
    }

    public double MaxCellSizeWidth
    {
      get
      {
        return Math.Round(this.ConvertFromDiu(this.model.MaxCellSize.Width), 2);
      }
    }

    public double MaxCellSizeHeight
    {
      get
      {
        return Math.Round(this.ConvertFromDiu(this.model.MaxCellSize.Height), 2);
      }
    }

    /// <summary>
    /// Spacing is read-only here and is raised by all three model handlers and by a unit change, so
    /// it refreshes whichever event fires.
    /// </summary>
    public double HorizontalSpacing
    {
      get
      {
        return this.ConvertFromDiu(this.model.HorizontalSpacing);
      }
    }

    public double VerticalSpacing
    {
      get
      {
        return this.ConvertFromDiu(this.model.VerticalSpacing);
      }
    }

    #endregion Properties

    #region Methods (6)

    /// <summary>
    /// Unsubscribes from the model so it no longer holds this instance, then writes the current
    /// unit into Settings.Default.MarginUnits, which the next constructor reads back.
    /// </summary>
    public override void Cleanup()
    {
      this.model.MarginChanged -= this.MarginChanged;
      this.model.CellSizeChanged -= this.CellSizeChanged;
      this.model.LayoutChanged -= this.LayoutChanged;
      Settings.Default.MarginUnits = (int)this.MeasurementUnit;
      base.Cleanup();
    }

    /// <summary>
    /// Both helpers read MeasurementUnit at call time, so a getter evaluated after a unit change
    /// uses the new unit.
    /// </summary>
    private double ConvertFromDiu(double value)
    {
      return UnitConverter.ConvertFromDiu(value, this.MeasurementUnit);
    }

    private double ConvertToDiu(double value)
    {
      return UnitConverter.ConvertToDiu(value, this.MeasurementUnit);
    }

    /// <summary>
    /// The model events carry no arguments, so each handler raises a fixed set of properties,
    /// including the read-only bounds that may move along with the edited values.
    /// </summary>
    private void CellSizeChanged()
    {
      this.RaisePropertyChanged(() => this.CellSizeHeight);
      this.RaisePropertyChanged(() => this.CellSizeWidth);
      this.RaisePropertyChanged(() => this.MaxCellSizeHeight);
      this.RaisePropertyChanged(() => this.MaxCellSizeWidth);
      this.RaisePropertyChanged(() => this.MinCellSizeHeight);
      this.RaisePropertyChanged(() => this.MinCellSizeWidth);
      this.RaisePropertyChanged(() => this.HorizontalSpacing);
      this.RaisePropertyChanged(() => this.VerticalSpacing);
    }

    private void MarginChanged()
    {
      this.RaisePropertyChanged(() => this.MarginLeft);
      this.RaisePropertyChanged(() => this.MarginTop);
      this.RaisePropertyChanged(() => this.MarginRight);
      this.RaisePropertyChanged(() => this.MarginBottom);
      this.RaisePropertyChanged(() => this.MinMarginLeft);
      this.RaisePropertyChanged(() => this.MinMarginTop);
      this.RaisePropertyChanged(() => this.MinMarginRight);
      this.RaisePropertyChanged(() => this.MinMarginBottom);
      this.RaisePropertyChanged(() => this.MaxMarginLeft);
      this.RaisePropertyChanged(() => this.MaxMarginTop);
      this.RaisePropertyChanged(() => this.MaxMarginRight);
      this.RaisePropertyChanged(() => this.MaxMarginBottom);
      this.RaisePropertyChanged(() => this.HorizontalSpacing);
      this.RaisePropertyChanged(() => this.VerticalSpacing);
    }

    private void LayoutChanged()
    {
      this.RaisePropertyChanged(() => this.Columns);
      this.RaisePropertyChanged(() => this.Rows);
      this.RaisePropertyChanged(() => this.MaxColumns);
      this.RaisePropertyChanged(() => this.MaxRows);
      this.RaisePropertyChanged(() => this.RotateToFit);
      this.RaisePropertyChanged(() => this.CropToFill);
      this.RaisePropertyChanged(() => this.HorizontalSpacing);
      this.RaisePropertyChanged(() => this.VerticalSpacing);
    }

    private void RefreshMetricProperties()
    {
      // Raises every property whose shown value depends on the unit.
      this.RaisePropertyChanged(() => this.MeasurementUnit);
      this.RaisePropertyChanged(() => this.MarginLeft);
      this.RaisePropertyChanged(() => this.MarginTop);
      this.RaisePropertyChanged(() => this.MarginRight);
      this.RaisePropertyChanged(() => this.MarginBottom);
      this.RaisePropertyChanged(() => this.MinMarginLeft);
      this.RaisePropertyChanged(() => this.MinMarginTop);
      this.RaisePropertyChanged(() => this.MinMarginRight);
      this.RaisePropertyChanged(() => this.MinMarginBottom);
      this.RaisePropertyChanged(() => this.MaxMarginLeft);
      this.RaisePropertyChanged(() => this.MaxMarginTop);
      this.RaisePropertyChanged(() => this.MaxMarginRight);
      this.RaisePropertyChanged(() => this.MaxMarginBottom);
      this.RaisePropertyChanged(() => this.CellSizeWidth);
      this.RaisePropertyChanged(() => this.CellSizeHeight);
      this.RaisePropertyChanged(() => this.MinCellSizeWidth);
      this.RaisePropertyChanged(() => this.MaxCellSizeWidth);
      this.RaisePropertyChanged(() => this.MinCellSizeHeight);
      this.RaisePropertyChanged(() => this.MaxCellSizeHeight);
      this.RaisePropertyChanged(() => this.HorizontalSpacing);
      this.RaisePropertyChanged(() => this.VerticalSpacing);
    }
    #endregion Methods
  }
}
