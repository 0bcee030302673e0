/*
 * Backs the print dialog: it loads the session settings, builds the child view models for layout,
 * printer, metadata, page preview and color management, and warns when no printer exists. Print
 * and Close end by sending a CloseWindowMessage through the MVVM Light messenger, with this
 * instance as the token. Print sends result true, and only after its printer checks pass. Cleanup
 * saves the session settings, then cleans up the printer, layout and metadata view models.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
  using System;
  using System.Windows;
  using System.Windows.Input;

  using LandeZa.OpticsPro.Activation.Interfaces;
  using LandeZa.OpticsPro.Export.Print.BitmapProviders;
  using LandeZa.OpticsPro.Export.Print.Interfaces;
  using LandeZa.OpticsPro.Export.Print.Properties;
  using LandeZa.OpticsPro.Export.Print.Utils;

  using Dop.Mvvm.Commands;
  using Dop.Mvvm.DialogBox;

  using Messenger = GalaSoft.MvvmLight.Messaging.Messenger;

  using DxONET.Logger.Extension;
  using DxONET.ViewModel;

  using ViewModels;

  internal class PrintControlViewModel : ViewModelBase
  {
  #region Fields (4)

    private readonly IPrintSession printSession;
    private readonly IOpticsProFeature opticsProFeature;
    private bool isEnabled = true;
    #endregion Fields

    #region Constructors (1)

    public PrintControlViewModel(IPrintSession printSession, IOpticsProFeature opticsProFeature)
    {
      if (printSession == null) throw new ArgumentNullException("printSession");
      if (opticsProFeature == null) throw new ArgumentNullException("opticsProFeature");
      this.printSession = printSession;
      this.opticsProFeature = opticsProFeature;
      this.CloseCommand = new RelayCommand(o => this.CloseDialog(false));
      this.PrintCommand = new RelayCommand(this.Print, this.CanPrint);
      // Settings are loaded before any child view model is built, so each one reads the loaded
      // values. PageViewModel also builds the cells for page 1 at once.
      printSession.Settings.LoadSettings();
      this.LayoutViewModel = new LayoutViewModel(printSession.Settings.LayoutSettings);
      this.PrinterSettingsViewModel = new PrinterSettingsViewModel(printSession.Settings.PrinterSettings);
      this.MetadataViewModel = new MetadataViewModel(printSession.Settings.MetadataSettings);
      this.PageViewModel = new PageViewModel(printSession, new PrintPreviewBitmapProviderFactory(), 1);
      this.ColorManagementViewModel = new ColorManagementViewModel(printSession.Settings.ColorManagementSettings);

      // Runs last because it reads PrinterSettingsViewModel. A missing printer only shows a
      // message, and construction still completes.
      this.EnsureHasPrinter();
    }

    #endregion Constructors

    #region Properties (9)

    public bool IsEnabled
    {
      get
      {
        // Reports false whenever there are no printers, whatever was last set. The setter raises
        // only IsEnabled, so a later change in HasPrinters is not announced from here.
        return this.isEnabled && this.PrinterSettingsViewModel.HasPrinters;
      }
      set
      {
        this.isEnabled = value;
        this.RaisePropertyChanged(() => this.IsEnabled);
      }
    }

    public bool IsTrialExpired
    {
      get
      {
        // True when the feature is expired or its clock is reported as invalid.
        return this.opticsProFeature.IsExpired || !this.opticsProFeature.IsClockValid;
      }
    }

    public LayoutViewModel LayoutViewModel { get; private set; }

    public PageViewModel PageViewModel { get; private set; }

    public MetadataViewModel MetadataViewModel { get; private set; }

    public PrinterSettingsViewModel PrinterSettingsViewModel { get; private set; }

    public ColorManagementViewModel ColorManagementViewModel { get; private set; }

    public ICommand PrintCommand { get; private set; }

    public ICommand CloseCommand { get; private set; }

    #endregion Properties

    #region Methods (12)

    public override void Cleanup()
    {
      this.printSession.Settings.SaveSettings();
      var viewModels = new ViewModelBase[] { this.PrinterSettingsViewModel
                                               , this.LayoutViewModel
                                               , this.MetadataViewModel};
      foreach (var viewModel in viewModels)
      {
        viewModel.Cleanup();
      }
      base.Cleanup();
    }

    internal void EnsureHasPrinter()
    {
      DialogMessage message = null;
      if (!this.PrinterSettingsViewModel.HasPrinters)
      {
        message = new DialogMessage(Resources.NoPrinters, null);
      }

      if (message != null)
      {
        Log.Helper.Print().Trace("No printer detected");
        message.Button = MessageBoxButton.OK;
        message.Icon = MessageBoxImage.Hand;
        this.ShowMessage(message);
      }
    }

    /// <summary>
    /// Checks in order for no printers at all, then for no selected printer. The first failing
    /// check picks the message, which is shown and makes the result false.
    /// </summary>
    private bool EnsureCanPrint()
    {
      DialogMessage message = null;
      if (!this.PrinterSettingsViewModel.HasPrinters)
      {
        message = new DialogMessage(Resources.NoPrinters, null);
      }
      else if (this.PrinterSettingsViewModel.SelectedPrinter == null)
      {
        message = new DialogMessage(Resources.NoCompatiblePrinters, null);
      }

      if (message != null)
      {
        Log.Helper.Print().Trace("No compatible printer %s", message);
        message.Button = MessageBoxButton.OK;
        message.Icon = MessageBoxImage.Hand;
        this.ShowMessage(message);
      }

      return message == null;
    }

    /// <summary>
    /// No printing happens here. After the checks pass, it disables the view and closes the dialog
    /// with result true, so the two traces bracket only that close.
    /// </summary>
    private void Print(object data)
    {
      if (this.EnsureCanPrint())
      {
        Log.Helper.Print().Trace("Start printing");
        this.IsEnabled = false;
        this.CloseDialog(true);
        Log.Helper.Print().Trace("End printing");
      }
    }

    /// <summary>
    /// Only HasPrinters gates the command; a missing selection is caught later by EnsureCanPrint,
    /// which shows a message.
    /// </summary>
    private bool CanPrint(object data)
    {
      return this.PrinterSettingsViewModel.HasPrinters;
    }

    private void CloseDialog(bool dialogResult)
    {
      // Sent with this instance as the token, so only recipients registered with that token
      // receive it.
      Messenger.Default.Send(new CloseWindowMessage(dialogResult), this);
    }
    
    private void ShowMessage(DialogMessage message)
    {
      Messenger.Default.Send(message, this);
    }

    #endregion Methods
  }
}
