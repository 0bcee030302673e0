/*
 * View model over the printer settings model that exposes printers, page sizes, orientations and
 * resolution for binding, and opens the printer driver's own properties dialog. Page sizes are
 * copied once into an observable collection and then kept in step through the model's
 * PageSizesChanged event. PrintCapabilitiesChanged only re-raises notifications for the dependent
 * properties. Both handlers are attached in the constructor and detached in Cleanup. The driver
 * dialog edits a DEVMODE converted from the model's print ticket, and its result is merged into a
 * validated ticket that updates page size, orientation and the model.
 */
namespace LandeZa.OpticsPro.Export.Print.ViewModels
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Printing;
    using System.Printing.Interop;
    using System.Runtime.InteropServices;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Interop;

    using Dop.Mvvm.DialogBox;
    using Dop.UI.DialogBox;

    using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
    using LandeZa.OpticsPro.Export.Print.Properties;
    using LandeZa.OpticsPro.Export.Print.Utils;

    using DxONET.Helpers;
    using DxONET.ViewModel;

    using GalaSoft.MvvmLight.Command;

    #endregion

    internal class PrinterSettingsViewModel : ViewModelBase
    {
        #region Fields

        private readonly IPrinterSettings model;
        private readonly ICommand showPrintSettingsCommand;
        /// <summary>
        /// Local copy of the model's page sizes that views bind to. After construction only
        /// OnPageSizesChanged changes it.
        /// </summary>
        private readonly ObservableCollection<PageMediaSize> pageSizes;

        #endregion // Fields

        #region Constructors

        public PrinterSettingsViewModel(IPrinterSettings model)
        {
            if (model == null)
            {
                throw new ArgumentNullException("model");
            }

            this.model = model;

            this.pageSizes = new ObservableCollection<PageMediaSize>(this.model.PageSizes);

            this.model.PrintCapabilitiesChanged += this.OnPrintCapabilitiesChanged;
            this.model.PageSizesChanged += this.OnPageSizesChanged;

            this.showPrintSettingsCommand = new RelayCommand<object>(this.ShowPrintSettings);
        }

        #endregion // Constructors

        #region Properties

        public bool HasPrinters
        {
            get
            {
                return this.model.HasPrinters;
            }
        }

        public int MinResolution
        {
            get
            {
                return this.model.MinResolution;
            }
        }

        public int MaxResolution
        {
            get
            {
                return this.model.MaxResolution;
            }
        }

        public IEnumerable<PageOrientation> PageOrientations
        {
            get
            {
                // Built lazily on every read by casting each System.Printing orientation to the
                // local PageOrientation enum by numeric value.
                return this.ConvertToLocalizedPageOrientations(this.model.PageOrientations);
            }
        }

        public ObservableCollection<PageMediaSize> PageSizes
        {
            get
            {
                return this.pageSizes;
            }
        }

        public IEnumerable<PrintQueue> Printers
        {
            get
            {
                return this.model.Printers;
            }
        }

        public PageOrientation SelectedPageOrientation
        {
            get
            {
                return (PageOrientation) this.model.SelectedPageOrientation;
            }

            set
            {
                if (this.SelectedPageOrientation != value)
                {
                    this.model.SelectedPageOrientation = (System.Printing.PageOrientation)value;
                    this.RaisePropertyChanged(() => this.SelectedPageOrientation);
                }
            }
        }

        public PageMediaSize SelectedPageSize
        {
            get
            {
                return this.model.SelectedPageSize;
            }

            set
            {
                if (this.SelectedPageSize != value)
                {
                    this.model.SelectedPageSize = value;
                    this.RaisePropertyChanged(() => this.SelectedPageSize);
                }
            }
        }

        public PrintQueue SelectedPrinter
        {
            get
            {
                return this.model.SelectedPrinter;
            }

            set
            {
                if (this.model.SelectedPrinter != value)
                {
                    this.model.SelectedPrinter = value;
                    this.RaisePropertyChanged(() => this.SelectedPrinter);
                }
            }
        }

        public int SelectedResolution
        {
            get
            {
                return this.model.SelectedResolution;
            }

            set
            {
                // Out-of-range input is clamped before the comparison. With a range of 300 to
                // 1200, setting 2400 stores 1200, and setting 1200 again then changes nothing.
                value = MathHelper.Clamp(value, this.MinResolution, this.MaxResolution);

                if (this.model.SelectedResolution != value)
                {
                    this.model.SelectedResolution = value;
                    this.RaisePropertyChanged(() => this.SelectedResolution);
                }
            }
        }

        public ICommand ShowPrintSettingsCommand
        {
            get
            {
                return this.showPrintSettingsCommand;
            }
        }

        #endregion // Properties

        #region Methods

        public override void Cleanup()
        {
            base.Cleanup();

            // Unsubscribing removes the model's references to this view model's handlers; without
            // it the model keeps this instance reachable.
            this.model.PrintCapabilitiesChanged -= this.OnPrintCapabilitiesChanged;
            this.model.PageSizesChanged -= this.OnPageSizesChanged;
        }

        private void ShowPrintSettings(object parameter)
        {
            // Without a selected printer there is no driver to ask, so the command does nothing.
            if (this.SelectedPrinter == null)
            {
                return;
            }

            // The owner is the Window passed as the command parameter, otherwise the application's
            // active window.
            Window ownerWindow = parameter as Window ?? Application.Current.Windows.Cast<Window>().SingleOrDefault(x => x.IsActive);

            var handle = new WindowInteropHelper(ownerWindow).Handle;

            using (var printTicketConverter = new PrintTicketConverter(this.SelectedPrinter.FullName, this.SelectedPrinter.ClientPrintSchemaVersion))
            {
                // The current print ticket is turned into the driver's DEVMODE bytes on a
                // user-default base, so the dialog opens on the current choices.
                byte[] devMode = printTicketConverter.ConvertPrintTicketToDevMode(this.model.PrintTicket, BaseDevModeType.UserDefault);

                // The byte array is pinned so the unmanaged call gets a fixed address. The same
                // buffer serves as both input and output, so the driver's edits land in devMode.
                GCHandle devModeHandle = GCHandle.Alloc(devMode, GCHandleType.Pinned);

                try
                {
                    IntPtr devModePtr = devModeHandle.AddrOfPinnedObject();

                    // The mode flags come from the model and are combined. The call returns a
                    // negative value on failure and 1 when the user confirms the dialog.
                    int res = DocumentProperties(
                        handle,
                        IntPtr.Zero,
                        this.SelectedPrinter.FullName,
                        devModePtr,
                        devModePtr,
                        this.model.InBuffer | this.model.InPrompt | this.model.OutBuffer);

                    if (res < 0)
                    {
                        LandeZaMessageBox.Show("An error has occurred. Can not update printer properties.", Resources.PrintWindowTitle, LandeZaMessageBoxButton.OK, LandeZaMessageBoxImage.Information);
                        return;
                    }

                    // Any other non-negative result, such as a cancelled dialog, leaves the ticket
                    // and the selections unchanged.
                    if (res != 1)
                    {
                        return;
                    }
                }
                finally
                {
                    // Freed on every path, the early returns included, so the array is never left
                    // pinned.
                    devModeHandle.Free();
                }

                var devModePrintTicket = printTicketConverter.ConvertDevModeToPrintTicket(devMode);
                // Merging the driver's ticket with the current one against the printer yields a
                // validated ticket, whose values then drive the selections below.
                var validationResult = this.SelectedPrinter.MergeAndValidatePrintTicket(this.model.PrintTicket, devModePrintTicket);
                var printTicket = validationResult.ValidatedPrintTicket;
                var newPageSize = printTicket.PageMediaSize;
                // Matched by name, width and height rather than by reference, so the selection
                // reuses the instance already in the bound list. A size not in the list is
                // selected as it is, and only a PageSizes notification is raised; it is not added
                // to the collection.
                var pageMediaSize = this.PageSizes.FirstOrDefault(pms => PageMediaSizeComparer.Instance.Equals(pms, newPageSize));
                if (pageMediaSize != null)
                {
                    this.SelectedPageSize = pageMediaSize;
                }
                else
                {
                    this.SelectedPageSize = newPageSize;
                    this.RaisePropertyChanged(() => this.PageSizes);
                }

                // The ticket may leave orientation unset, and then the current orientation stays.
                if (printTicket.PageOrientation.HasValue)
                {
                    var pageOrientation = (PageOrientation)printTicket.PageOrientation.Value;
                    if (this.SelectedPageOrientation != pageOrientation)
                    {
                        // Picked from the offered orientations; if none matches, FirstOrDefault
                        // yields the enum's default value.
                        this.SelectedPageOrientation = this.PageOrientations.FirstOrDefault(o => o == pageOrientation);
                    }
                }

                // Stored last, after the page size and orientation setters have run.
                this.model.PrintTicket = printTicket;
            }
        }

        private IEnumerable<PageOrientation> ConvertToLocalizedPageOrientations(IEnumerable<System.Printing.PageOrientation> pageOrientations)
        {
            foreach (var pageOrientation in pageOrientations)
            {
                yield return (PageOrientation)pageOrientation;
            }
        }

        private void OnPrintCapabilitiesChanged()
        {
            // The model's capabilities changed, so bindings reread the selected size, the
            // orientation list and the selected orientation.
            this.RaisePropertyChanged(() => this.SelectedPageSize);
            this.RaisePropertyChanged(() => this.PageOrientations);
            this.RaisePropertyChanged(() => this.SelectedPageOrientation);
        }

        /// <summary>
        /// A null list is skipped. Removal relies on the collection's default equality, not on
        /// PageMediaSizeComparer.
        /// </summary>
        private void OnPageSizesChanged(IEnumerable<PageMediaSize> added, IEnumerable<PageMediaSize> removed)
        {
            if (added != null)
            {
                foreach (PageMediaSize pageMediaSize in added)
                {
                    this.pageSizes.Add(pageMediaSize);
                }
            }

            if (removed != null)
            {
                foreach (PageMediaSize printerPageMediaSize in removed)
                {
                    this.pageSizes.Remove(printerPageMediaSize);
                }
            }
        }

        #endregion // Methods

        /// <summary>
        /// Win32 DocumentProperties from winspool.drv, bound to its Unicode form. The two IntPtr
        /// buffers may point at the same DEVMODE, as they do in ShowPrintSettings.
        /// </summary>
        [DllImport("winspool.drv", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern int DocumentProperties(IntPtr hwnd, IntPtr printer, [MarshalAs(UnmanagedType.LPWStr)] string deviceName, IntPtr devModeOutput, IntPtr devModeInput, int mode);
    }
}
