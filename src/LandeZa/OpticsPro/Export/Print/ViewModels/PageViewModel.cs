/*
 * Drives the print preview page: it turns the session's items and layout settings into the
 * CellViewModel set for one page, and exposes paper, margin and cell geometry for binding.
 * PageIndex is the hub: setting it rebuilds PageCells, and replacing PageCells first cleans up the
 * previous cells. Layout, cell size, margin and printer events from the session settings are
 * subscribed in the constructor and removed in Cleanup. A layout change clamps the page index and
 * rebuilds the cells, while the other events only re-raise geometry properties. The next and
 * previous commands step the index within 1 to PageCount.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
  using System;
  using System.Collections.Generic;
  using System.Linq;
  using System.Printing;
  using System.Windows;

  using LandeZa.OpticsPro.Export.Print.BitmapProviders;
  using LandeZa.OpticsPro.Export.Print.Interfaces;
  using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
  using LandeZa.OpticsPro.Export.Print.Interfaces.Models;

  using Dop.Mvvm.Commands;

  using DxONET.ViewModel;

  public class PageViewModel : ViewModelBase
  {
  #region Fields (4)

    private readonly IPrintSession printSession;
    private readonly Interfaces.BitmapProviders.IPrintBitmapProviderFactory printBitmapProviderFactory;
    private readonly ILayoutSettings layoutSettings;
    private readonly IPrinterSettings printerSettings;
    /// <summary>
    /// One-based page number; the constructor rejects values below 1, and GetCellsForCurrentPage
    /// subtracts 1 to find the first item.
    /// </summary>
    private int pageIndex = 1;
    /// <summary>
    /// Cells of the current page only; the list is rebuilt on every page or layout change and is
    /// null after Cleanup.
    /// </summary>
    private List<CellViewModel> pageCells;
    #endregion Fields

    #region Constructors (1)

    public PageViewModel(IPrintSession session, IPrintBitmapProviderFactory printBitmapProviderFactory, int pageIndex)
    {
      if (session == null) throw new ArgumentNullException("session");
      if (printBitmapProviderFactory == null) throw new ArgumentNullException("printBitmapProviderFactory");
      if (pageIndex < 1) throw new ArgumentOutOfRangeException("pageIndex");

      NextPageCommand = new RelayCommand(this.ExecuteNextPageCommand, this.CanExecuteNextPageCommand);
      PreviousPageCommand = new RelayCommand(this.ExecutePreviousPageCommand, this.CanExecutePreviousPageCommand);

      this.printBitmapProviderFactory = printBitmapProviderFactory;
      this.printSession = session;
      this.layoutSettings = session.Settings.LayoutSettings;
      this.printerSettings = session.Settings.PrinterSettings;
      // Events are registered and PageIndex is then set through the property, so page cells exist
      // before the constructor returns. The settings fields must already be assigned, because
      // building cells reads them.
      this.RegisterSettingsEvents();
      this.PageIndex = pageIndex;
    }

    #endregion Constructors

    #region Properties (16)

    public RelayCommand NextPageCommand { get; set; }

    public Thickness Margin
    {
      get
      {
        // Uses the layout model's values unconverted, unlike LayoutViewModel, which shows them in
        // the chosen unit.
        return new Thickness(this.layoutSettings.MarginLeft, this.layoutSettings.MarginTop, this.layoutSettings.MarginRight, this.layoutSettings.MarginBottom);
      }
    }

    public int PageCount
    {
      get
      {
        // Computed by the session on every read and never cached, so each command check asks
        // again.
        return this.printSession.ComputePageCount();
      }
    }

    public int PageIndex
    {
      get
      {
        return this.pageIndex;
      }

      set
      {
        this.pageIndex = value;
        this.UpdatePageCells();
        this.RaisePropertyChanged(() => this.PageIndex);
      }
    }

    public int Columns
    {
      get
      {
        return this.layoutSettings.Columns;
      }
    }

    public int Rows
    {
      get
      {
        return this.layoutSettings.Rows;
      }
    }

    public double PaperWidth
    {
      get
      {
        // Swaps the page size's width and height for any orientation other than Portrait, so a
        // size of 816 by 1056 in Landscape gives PaperWidth 1056. A missing selected size, or a
        // missing dimension, gives 0.
        return this.printerSettings.SelectedPageSize == null
            ? 0.0
            : this.printerSettings.SelectedPageOrientation == System.Printing.PageOrientation.Portrait
            ? this.printerSettings.SelectedPageSize.Width.GetValueOrDefault()
            : this.printerSettings.SelectedPageSize.Height.GetValueOrDefault();
      }
    }

    public double PaperHeight
    {
      get
      {
        return this.printerSettings.SelectedPageSize == null
            ? 0.0
            : this.printerSettings.SelectedPageOrientation == System.Printing.PageOrientation.Portrait
            ? this.printerSettings.SelectedPageSize.Height.GetValueOrDefault()
            : this.printerSettings.SelectedPageSize.Width.GetValueOrDefault();
      }
    }

    public double CellWidth
    {
      get
      {
        return this.layoutSettings.CellWidth;
      }
    }

    public double CellHeight
    {
      get
      {
        return this.layoutSettings.CellHeight;
      }
    }

    public double MaxCellWidth
    {
      get
      {
        return this.layoutSettings.MaxCellSize.Width;
      }
    }

    public double MaxCellHeight
    {
      get
      {
        return this.layoutSettings.MaxCellSize.Height;
      }
    }

    public Thickness CellOuterMargin
    {
      get
      {
        // Centers a cell inside its maximum box: MaxCellWidth 300 and CellWidth 240 give 30 on
        // each side.
        var horizontalMargin = (this.MaxCellWidth - this.CellWidth) / 2;
        var verticalMargin = (this.MaxCellHeight - this.CellHeight) / 2;
        return new Thickness(horizontalMargin, verticalMargin, horizontalMargin, verticalMargin);
      }
    }

    public Size CellSpacing
    {
      get
      {
        return new Size(this.layoutSettings.HorizontalSpacing, this.layoutSettings.VerticalSpacing);
      }
    }

    public List<CellViewModel> PageCells
    {
      get
      {
        return this.pageCells;
      }

      // The old cells are cleaned up and their list is cleared before the new list is stored, so
      // anyone holding the old list reference sees it empty.
      private set
      {
        this.CleanupCellViewModels();
        this.pageCells = value;
        this.RaisePropertyChanged(() => this.PageCells);
      }
    }

    public RelayCommand PreviousPageCommand { get; set; }

    #endregion Properties

    #region Methods (4)

    public override void Cleanup()
    {
      this.CleanupCellViewModels();
      base.Cleanup();
      this.UnRegisterSettingsEvents();
    }

    /// <summary>
    /// Asks each cell on the current page to fetch its image. PageCells is set from construction
    /// until Cleanup nulls it, so this must not run after Cleanup.
    /// </summary>
    public void RequestImages()
    {
      foreach (var cell in this.PageCells)
      {
        cell.GetImage();
      }
    }

    private bool CanExecuteNextPageCommand(object obj)
    {
      return this.PageIndex + 1 <= this.PageCount;
    }

    private void ExecuteNextPageCommand(object obj)
    {
      // Repeats the CanExecute test, so a direct call at the last page leaves PageIndex unchanged.
      if (this.PageIndex + 1 <= this.PageCount)
      {
        this.PageIndex++;
      }
    }

    private bool CanExecutePreviousPageCommand(object obj)
    {
      return this.PageIndex - 1 >= 1;
    }

    private void ExecutePreviousPageCommand(object obj)
    {
      if (this.PageIndex - 1 >= 1)
      {
        this.PageIndex--;
      }
    }

    private void OnMarginsChanged()
    {
      this.RaisePropertyChanged(() => this.Margin);
    }

    private void OnLayoutChanged()
    {
      // Writes the field directly so the cells are rebuilt only once, below. For example, page 3
      // becomes page 2 when the new layout yields 2 pages. PageIndex is then raised by hand,
      // because the setter was bypassed.
      this.pageIndex = Math.Min(this.PageCount, this.pageIndex);
      this.UpdatePageCells();
      this.RaisePropertyChanged(() => this.PageCount);
      this.RaisePropertyChanged(() => this.PageIndex);
      this.RaisePropertyChanged(() => this.Rows);
      this.RaisePropertyChanged(() => this.Columns);
      this.RaisePropertyChanged(() => this.CellSpacing);
      this.RaisePropertyChanged(() => this.CellOuterMargin);
    }

    private void OnCellSizeChanged()
    {
      this.RaisePropertyChanged(() => this.CellWidth);
      this.RaisePropertyChanged(() => this.CellHeight);
      this.RaisePropertyChanged(() => this.CellSpacing);
      this.RaisePropertyChanged(() => this.CellOuterMargin);
    }

    private void OnPrinterSettingsChanged()
    {
      this.RaisePropertyChanged(() => this.PaperWidth);
      this.RaisePropertyChanged(() => this.PaperHeight);
      this.RaisePropertyChanged(() => this.CellSpacing);
      this.RaisePropertyChanged(() => this.CellOuterMargin);
    }

    private void RegisterSettingsEvents()
    {
      this.layoutSettings.CellSizeChanged += this.OnCellSizeChanged;
      this.layoutSettings.LayoutChanged += this.OnLayoutChanged;
      this.layoutSettings.MarginChanged += this.OnMarginsChanged;
      this.printerSettings.PrintCapabilitiesChanged += this.OnPrinterSettingsChanged;
      // One handler serves both printer events, since each one changes paper and cell geometry in
      // the same way.
      this.printerSettings.SelectedPageSizeChanged += this.OnPrinterSettingsChanged;
    }

    private void UnRegisterSettingsEvents()
    {
      this.layoutSettings.CellSizeChanged -= this.OnCellSizeChanged;
      this.layoutSettings.LayoutChanged -= this.OnLayoutChanged;
      this.layoutSettings.MarginChanged -= this.OnMarginsChanged;
      this.printerSettings.SelectedPageSizeChanged -= this.OnPrinterSettingsChanged;
      this.printerSettings.PrintCapabilitiesChanged -= this.OnPrinterSettingsChanged;
    }

    private void UpdatePageCells()
    {
      this.PageCells = this.GetCellsForCurrentPage();
    }
    private List<CellViewModel> GetCellsForCurrentPage()
    {
      // Compute page
      var itemCount = this.printSession.ItemCount;
      // Example: 2 rows by 3 columns with 10 items gives 6 per page, and page 2 starts at item 6
      // and takes min(12, 10) - 6 = 4 items. With 4 items and a 6-cell grid, itemPerPage is 4.
      // With no items, every value is 0 and the page is empty.
      var itemPerPage = Math.Min(this.Rows * this.Columns, itemCount);
      var firstItemIndex = (this.PageIndex - 1) * itemPerPage;
      var cellCount = Math.Min(firstItemIndex + itemPerPage, itemCount) - firstItemIndex;

      // Items with a null or empty SourcePath are dropped after slicing, so a page can show fewer
      // cells than cellCount. Each cell gets its own bitmap provider from the factory.
      return this.printSession.Items.Skip(firstItemIndex).Take(cellCount).Where(x => !string.IsNullOrEmpty(x.SourcePath)).Select(printItem => new CellViewModel(this.printerSettings, this.layoutSettings, this.printSession.Settings.MetadataSettings, this.printSession.Settings.ColorManagementSettings, printItem, this.printBitmapProviderFactory.CreateBitmapProvider(printItem))).ToList();
    }
    private void CleanupCellViewModels()
    {
      // The guard makes repeated calls harmless, since the first call nulls the field.
      if (this.pageCells != null)
      {
        foreach (var item in this.pageCells)
        {
          item.Cleanup();
        }
        this.pageCells.Clear();
        this.pageCells = null;
      }
    }
    #endregion Methods
  }
}
