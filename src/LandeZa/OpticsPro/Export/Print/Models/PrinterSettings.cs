using System;
using System.Collections.Generic;
using System.Linq;
using System.Printing;
using System.Windows;
using DxONET.Logger.Extension;
using LandeZa.OpticsPro.Export.Print.Interfaces.Models;
using LandeZa.OpticsPro.Export.Print.Properties;
using LandeZa.OpticsPro.Export.Print.Utils;
using PageOrientation = System.Printing.PageOrientation;

namespace LandeZa.OpticsPro.Export.Print.Models
{
    /// <summary>
    /// The printer choice of a print job. It lists the print queues of this machine, selects the
    /// default one and, for the selected queue, reads its print ticket and capabilities: page
    /// sizes, orientations, resolution range and imageable area. Page size, orientation and
    /// resolution are kept in the print ticket, so the document is printed with them. All
    /// lengths are device-independent units (1/96 inch).
    /// </summary>
    public class PrinterSettings : IPrinterSettings
    {
        #region Constants and Fields

        /// <summary>
        /// DocumentProperties mode flags: the dialog reads the given DEVMODE, prompts the user and
        /// writes the result back into the buffer.
        /// </summary>
        private const int DocumentPropertiesInBuffer = 8;
        private const int DocumentPropertiesInPrompt = 4;
        private const int DocumentPropertiesOutBuffer = 2;

        /// <summary>
        /// Used when the driver reports no resolution at all.
        /// </summary>
        private const int DefaultResolution = 300;

        /// <summary>
        /// Tolerance, in device-independent units, for finding a stored page size again.
        /// </summary>
        private const double PageSizeTolerance = 0.5;

        private readonly Settings defaultSettings;

        private readonly List<PrintQueue> printers = new List<PrintQueue>();
        private readonly List<PageMediaSize> pageSizes = new List<PageMediaSize>();

        private IEnumerable<PageOrientation> pageOrientations = new PageOrientation[0];

        private PrintQueue selectedPrinter;
        private PageMediaSize selectedPageSize;
        private int selectedResolution = DefaultResolution;
        private PrintTicket printTicket;
        private PrintCapabilities printCapabilities;

        private int minResolution = DefaultResolution;
        private int maxResolution = DefaultResolution;

        #endregion

        public PrinterSettings()
            : this(Settings.Default)
        {
        }

        internal PrinterSettings(Settings settings)
        {
            defaultSettings = settings;

            ReadPrinters();
            SelectDefaultPrinter();
        }

        public event Action PrintCapabilitiesChanged;
        public event Action<IEnumerable<PageMediaSize>, IEnumerable<PageMediaSize>> PageSizesChanged;
        public event MarginChangedHandler MarginChanged;
        public event Action SelectedPageSizeChanged;

        #region Printer Settings Interface Members

        public int InPrompt
        {
            get { return DocumentPropertiesInPrompt; }
        }

        public int InBuffer
        {
            get { return DocumentPropertiesInBuffer; }
        }

        public int OutBuffer
        {
            get { return DocumentPropertiesOutBuffer; }
        }

        public int MinResolution
        {
            get { return minResolution; }
        }

        public int MaxResolution
        {
            get { return maxResolution; }
        }

        public IEnumerable<PrintQueue> Printers
        {
            get { return printers; }
        }

        public IEnumerable<PageMediaSize> PageSizes
        {
            get { return pageSizes; }
        }

        public bool HasPrinters
        {
            get { return printers.Count > 0; }
        }

        /// <summary>
        /// The resolution in dots per inch, the same horizontally and vertically.
        /// </summary>
        public int SelectedResolution
        {
            get { return selectedResolution; }
            set
            {
                selectedResolution = value;

                if (printTicket != null)
                {
                    printTicket.PageResolution = new PageResolution(value, value);
                }
            }
        }

        public IEnumerable<PageOrientation> PageOrientations
        {
            get { return pageOrientations; }
            set { pageOrientations = value ?? new PageOrientation[0]; }
        }

        public PrintTicket PrintTicket
        {
            get { return printTicket; }
            set { printTicket = value; }
        }

        /// <summary>
        /// Selecting a printer reads its own ticket and capabilities; the page size in use is
        /// kept when the new printer offers it too.
        /// </summary>
        public PrintQueue SelectedPrinter
        {
            get { return selectedPrinter; }
            set
            {
                if (selectedPrinter != value)
                {
                    ApplyPrinter(value);
                }
            }
        }

        public PageMediaSize SelectedPageSize
        {
            get { return selectedPageSize; }
            set
            {
                if (printTicket == null || value == null)
                {
                    return;
                }

                selectedPageSize = value;
                printTicket.PageMediaSize = value;
                RaiseEvent(SelectedPageSizeChanged);
                UpdateMargins();
            }
        }

        /// <summary>
        /// Changing the orientation changes the page's width and height, so it is announced as a
        /// page size change too.
        /// </summary>
        public PageOrientation SelectedPageOrientation
        {
            get
            {
                return printTicket == null || !printTicket.PageOrientation.HasValue
                    ? PageOrientation.Unknown
                    : printTicket.PageOrientation.Value;
            }
            set
            {
                if (printTicket == null || value == SelectedPageOrientation)
                {
                    return;
                }

                printTicket.PageOrientation = value;
                RaiseEvent(SelectedPageSizeChanged);
                UpdateMargins();
            }
        }

        /// <summary>
        /// Setting the capabilities refreshes the page sizes, orientations and resolution range
        /// offered for the selected printer.
        /// </summary>
        public PrintCapabilities PrintCapabilities
        {
            get { return printCapabilities; }
            set
            {
                ReadCapabilities(value);
                RaiseEvent(PrintCapabilitiesChanged);
            }
        }

        public void SelectDefaultPrinter()
        {
            PrintQueue defaultPrinter = null;

            try
            {
                var defaultQueue = LocalPrintServer.GetDefaultPrintQueue();
                defaultPrinter = printers.FirstOrDefault(p => p.FullName == defaultQueue.FullName);
            }
            catch (Exception e)
            {
                // A machine without a default printer throws here; the first printer is used.
                Log.Helper.Print().Warn(e, "Could not read the default printer");
            }

            ApplyPrinter(defaultPrinter ?? printers.FirstOrDefault());
        }

        public void AddPageMediaSize(PageMediaSize pageMediaSize)
        {
            if (pageMediaSize == null || pageSizes.Any(size => PageMediaSizeComparer.Instance.Equals(size, pageMediaSize)))
            {
                return;
            }

            pageSizes.Add(pageMediaSize);
            RaisePageSizesChanged(new[] { pageMediaSize }, null);
        }

        #endregion

        #region Settings Base Members

        /// <summary>
        /// Selects the stored printer, then its stored page size, orientation and resolution when
        /// the printer still offers them. A printer that no longer exists leaves the default one.
        /// The selection is applied again in any case, so every listener gets the page size and
        /// margins of the selected printer.
        /// </summary>
        public void LoadSettings()
        {
            var printer = printers.FirstOrDefault(p => p.FullName == defaultSettings.PrinterName) ?? selectedPrinter;
            ApplyPrinter(printer);

            if (printTicket == null)
            {
                return;
            }

            var storedSize = defaultSettings.PageSize;
            var pageSize = pageSizes.FirstOrDefault(size =>
                Math.Abs(size.Width.GetValueOrDefault() - storedSize.Width) < PageSizeTolerance &&
                Math.Abs(size.Height.GetValueOrDefault() - storedSize.Height) < PageSizeTolerance);

            if (pageSize != null)
            {
                SelectedPageSize = pageSize;
            }

            if (pageOrientations.Contains(defaultSettings.PageOrientation))
            {
                SelectedPageOrientation = defaultSettings.PageOrientation;
            }

            if (defaultSettings.Resolution >= minResolution && defaultSettings.Resolution <= maxResolution)
            {
                SelectedResolution = defaultSettings.Resolution;
            }
        }

        public void SaveSettings()
        {
            defaultSettings.PrinterName = selectedPrinter == null ? string.Empty : selectedPrinter.FullName;

            var pageSize = SelectedPageSize;
            defaultSettings.PageSize = pageSize == null
                ? new Size()
                : new Size(pageSize.Width.GetValueOrDefault(), pageSize.Height.GetValueOrDefault());

            defaultSettings.PageOrientation = SelectedPageOrientation;
            defaultSettings.Resolution = SelectedResolution;
        }

        #endregion

        #region Private Methods

        private void ReadPrinters()
        {
            try
            {
                // The server is not disposed, because the queues it lists keep using it.
                var printServer = new LocalPrintServer();
                printers.AddRange(printServer.GetPrintQueues(new[] { EnumeratedPrintQueueTypes.Local, EnumeratedPrintQueueTypes.Connections }));
            }
            catch (Exception e)
            {
                // Without a print spooler there is no printer to offer.
                Log.Helper.Print().Warn(e, "Could not list the printers");
            }
        }

        /// <summary>
        /// Makes a printer the selected one: its user ticket (or default ticket) becomes the job
        /// ticket, with the page size in use carried over when the printer offers it, and its
        /// capabilities are read for that ticket.
        /// </summary>
        private void ApplyPrinter(PrintQueue printer)
        {
            var previousPageSize = SelectedPageSize;

            selectedPrinter = printer;
            selectedPageSize = null;
            printTicket = null;
            PrintCapabilities capabilities = null;

            if (printer != null)
            {
                try
                {
                    printTicket = (printer.UserPrintTicket ?? printer.DefaultPrintTicket ?? new PrintTicket()).Clone();
                    capabilities = printer.GetPrintCapabilities(printTicket);
                }
                catch (Exception e)
                {
                    Log.Helper.Print().Warn(e, "Could not read the capabilities of printer {0}", printer.FullName);
                    printTicket = printTicket ?? new PrintTicket();
                }
            }

            ReadCapabilities(capabilities);

            if (printTicket != null)
            {
                // The size in use is kept when the printer offers it too; else the ticket's own size
                // (as the list's instance); else the first size the printer offers.
                selectedPageSize = FindPageSize(previousPageSize) ?? FindPageSize(printTicket.PageMediaSize) ?? pageSizes.FirstOrDefault();
                if (selectedPageSize != null)
                {
                    printTicket.PageMediaSize = selectedPageSize;
                }

                if (!printTicket.PageOrientation.HasValue || !pageOrientations.Contains(printTicket.PageOrientation.Value))
                {
                    printTicket.PageOrientation = pageOrientations.FirstOrDefault();
                }

                // The ticket's resolution is kept when the printer offers it, else the highest one.
                var resolution = printTicket.PageResolution != null && printTicket.PageResolution.X.HasValue
                    ? printTicket.PageResolution.X.Value
                    : maxResolution;
                SelectedResolution = resolution >= minResolution && resolution <= maxResolution ? resolution : maxResolution;
            }

            // Announced once the selection is complete, so listeners read the new printer's page.
            RaiseEvent(PrintCapabilitiesChanged);
            RaiseEvent(SelectedPageSizeChanged);
            UpdateMargins();
        }

        private void ReadCapabilities(PrintCapabilities capabilities)
        {
            printCapabilities = capabilities;

            UpdatePageSizes();
            UpdatePageOrientations();
            UpdateResolutionRange();
        }

        private PageMediaSize FindPageSize(PageMediaSize pageMediaSize)
        {
            if (pageMediaSize == null)
            {
                return null;
            }

            return pageSizes.FirstOrDefault(size => PageMediaSizeComparer.Instance.Equals(size, pageMediaSize));
        }

        /// <summary>
        /// Replaces the page size list by the sizes of the capabilities, keeping the instances of
        /// the sizes both lists hold, and announces the added and removed sizes. Sizes without
        /// both dimensions are not offered.
        /// </summary>
        private void UpdatePageSizes()
        {
            var offered = printCapabilities == null
                ? new List<PageMediaSize>()
                : printCapabilities.PageMediaSizeCapability
                    .Where(size => size.Width.HasValue && size.Height.HasValue && size.Width.Value > 0 && size.Height.Value > 0)
                    .ToList();

            var removed = pageSizes.Where(size => !offered.Any(o => PageMediaSizeComparer.Instance.Equals(o, size))).ToList();
            var added = offered.Where(o => !pageSizes.Any(size => PageMediaSizeComparer.Instance.Equals(o, size))).ToList();

            foreach (var size in removed)
            {
                pageSizes.Remove(size);
            }

            pageSizes.AddRange(added);

            if (added.Count > 0 || removed.Count > 0)
            {
                RaisePageSizesChanged(added, removed);
            }
        }

        /// <summary>
        /// Only portrait and landscape are offered; a printer that reports neither prints portrait.
        /// </summary>
        private void UpdatePageOrientations()
        {
            var orientations = printCapabilities == null
                ? new List<PageOrientation>()
                : printCapabilities.PageOrientationCapability
                    .Where(o => o == PageOrientation.Portrait || o == PageOrientation.Landscape)
                    .Distinct()
                    .ToList();

            if (orientations.Count == 0)
            {
                orientations.Add(PageOrientation.Portrait);
            }

            PageOrientations = orientations;
        }

        private void UpdateResolutionRange()
        {
            var resolutions = printCapabilities == null
                ? new List<int>()
                : printCapabilities.PageResolutionCapability
                    .Where(r => r.X.HasValue && r.X.Value > 0)
                    .Select(r => r.X.Value)
                    .ToList();

            minResolution = resolutions.Count == 0 ? DefaultResolution : resolutions.Min();
            maxResolution = resolutions.Count == 0 ? DefaultResolution : resolutions.Max();
        }

        /// <summary>
        /// Reads the imageable area for the selected size and orientation, and announces the
        /// unprintable border around it as the minimum margins. Without it the margins are 0.
        /// </summary>
        private void UpdateMargins()
        {
            double left = 0, top = 0, right = 0, bottom = 0;

            var pageSize = SelectedPageSize;
            if (selectedPrinter != null && printTicket != null && pageSize != null)
            {
                try
                {
                    var imageableArea = selectedPrinter.GetPrintCapabilities(printTicket).PageImageableArea;
                    if (imageableArea != null)
                    {
                        var landscape = SelectedPageOrientation == PageOrientation.Landscape;
                        var pageWidth = landscape ? pageSize.Height.GetValueOrDefault() : pageSize.Width.GetValueOrDefault();
                        var pageHeight = landscape ? pageSize.Width.GetValueOrDefault() : pageSize.Height.GetValueOrDefault();

                        left = Math.Max(0, imageableArea.OriginWidth);
                        top = Math.Max(0, imageableArea.OriginHeight);
                        right = Math.Max(0, pageWidth - imageableArea.OriginWidth - imageableArea.ExtentWidth);
                        bottom = Math.Max(0, pageHeight - imageableArea.OriginHeight - imageableArea.ExtentHeight);
                    }
                }
                catch (Exception e)
                {
                    Log.Helper.Print().Warn(e, "Could not read the imageable area of printer {0}", selectedPrinter.FullName);
                }
            }

            var handler = MarginChanged;
            if (handler != null)
            {
                handler(left, top, right, bottom);
            }
        }

        private void RaisePageSizesChanged(IEnumerable<PageMediaSize> added, IEnumerable<PageMediaSize> removed)
        {
            var handler = PageSizesChanged;
            if (handler != null)
            {
                handler(added, removed);
            }
        }

        private void RaiseEvent(Action action)
        {
            if (action != null)
            {
                action();
            }
        }

        #endregion
    }
}
