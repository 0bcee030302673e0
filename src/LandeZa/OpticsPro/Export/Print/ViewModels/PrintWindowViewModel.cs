/*
 * View model of the print dialog. It loads the session's settings, wraps their layout, printer and
 * metadata parts in child view models, previews page 1, and exposes the Print and Close commands.
 * It reaches the window only through Messenger messages sent with itself as the token; the window
 * receives them because it registers with its data context as the token. Printing validates the
 * printer choice, creates an exporter, closes the dialog and runs the export on a worker thread.
 * Cleanup saves the settings and cleans the child view models.
 */
using LandeZa.OpticsPro.Export.Print.BitmapProviders;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
using LandeZa.OpticsPro.Export.Print.Properties;
using DxONET.ViewModel;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Windows;
using System.Windows.Input;
using DxONET.UI.Commands;
using DxONET.UI.Mvvm;

namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    internal class PrintWindowViewModel : ViewModelBase
    {
        #region Fields

        private readonly IPrintService printService;
        private readonly IPrintSession printSession;

        private bool isEnabled = true;

        #endregion

        #region Constructor

        public PrintWindowViewModel(IPrintSession printSession, IPrintService printService)
        {
            if (printSession == null)
            {
                throw new ArgumentNullException("printSession");
            }

            if (printService == null)
            {
                throw new ArgumentNullException("printService");
            }

            this.printSession = printSession;
            this.printService = printService;

            CloseCommand = new RelayCommand(o => CloseDialog(false));
            PrintCommand = new RelayCommand(Print, CanPrint);

            // Settings are loaded before the child view models are built over the settings
            // objects.
            printSession.Settings.LoadSettings();

            LayoutViewModel = new LayoutViewModel(printSession.Settings.LayoutSettings);
            PrinterSettingsViewModel = new PrinterSettingsViewModel(printSession.Settings.PrinterSettings);
            MetadataViewModel = new MetadataViewModel(printSession.Settings.MetadataSettings);
            // The preview always shows page 1, drawn through PrintPreviewBitmapProviderFactory.
            PageViewModel = new PageViewModel(printSession, new PrintPreviewBitmapProviderFactory(), 1);
            EnsureHasPrinter();
        }

        #endregion

        #region Properties

        public bool IsEnabled
        {
            get
            {
                // The dialog stays disabled whenever no printer is installed, whatever the stored
                // flag says.
                return isEnabled && PrinterSettingsViewModel.HasPrinters;
            }
            set
            {
                isEnabled = value;
                RaisePropertyChanged(() => IsEnabled);
            }
        }

        public LayoutViewModel LayoutViewModel { get; private set; }

        public PageViewModel PageViewModel { get; private set; }

        public MetadataViewModel MetadataViewModel { get; private set; }

        public PrinterSettingsViewModel PrinterSettingsViewModel { get; private set; }

        #endregion

        #region Commands

        public ICommand PrintCommand { get; private set; }

        public ICommand CloseCommand { get; private set; }

        #endregion

        #region ViewModelBase Implementations

        public override void Cleanup()
        {
            // Settings are saved on every cleanup, so choices persist whether the dialog was
            // closed by printing or by Close.
            printSession.Settings.SaveSettings();

            foreach (ViewModelBase viewModel in new ViewModelBase[] { PrinterSettingsViewModel, LayoutViewModel, MetadataViewModel })
            {
                viewModel.Cleanup();
            }

            base.Cleanup();
        }

        #endregion

        #region Private Methods

        internal void EnsureHasPrinter()
        {
            DialogMessage message = null;

            if (!PrinterSettingsViewModel.HasPrinters)
            {
                message = new DialogMessage(Resources.NoPrinters, null);
            }

            if (message != null)
            {
                message.Button = MessageBoxButton.OK;

                message.Icon = MessageBoxImage.Hand;
                ShowMessage(message);
            }
        }

        private bool EnsureCanPrint()
        {
            DialogMessage message = null;

            // Checks run in order: no printers gives NoPrinters, and printers with none selected
            // gives NoCompatiblePrinters. The method returns true only when no message was shown.
            if (!PrinterSettingsViewModel.HasPrinters)
            {
                message = new DialogMessage(Resources.NoPrinters, null);
            }
            else if (PrinterSettingsViewModel.SelectedPrinter == null)
            {
                message = new DialogMessage(Resources.NoCompatiblePrinters, null);
            }

            if (message != null)
            {
                message.Button = MessageBoxButton.OK;
                message.Icon = MessageBoxImage.Hand;
                ShowMessage(message);
            }

            return message == null;
        }

        private void Print(object data)
        {
            if (EnsureCanPrint())
            {
                // The exporter is created while the dialog is still open, and IsEnabled goes false
                // before the close message is sent.
                IPrintSessionExporter printSessionExporter = printService.CreatePrintSessionExporter(printSession);
                IsEnabled = false;
                CloseDialog(true);
                // Print blocks until the job completes, and the writer needs the UI dispatcher.
                System.Threading.Tasks.Task.Run(() => printSessionExporter.Print());
            }
        }

        /// <summary>
        /// Only the presence of printers enables the command. A missing printer selection is caught
        /// by EnsureCanPrint when the command runs.
        /// </summary>
        private bool CanPrint(object data)
        {
            return PrinterSettingsViewModel.HasPrinters;
        }

        private void CloseDialog(bool dialogResult)
        {
            // The dialog result travels in the message, and the window sets it before closing
            // itself.
            Messenger.Default.Send(new CloseWindowMessage(dialogResult), this);
        }

        private void ShowMessage(DialogMessage message)
        {
            Messenger.Default.Send(message, this);
        }

        #endregion
    }
}
