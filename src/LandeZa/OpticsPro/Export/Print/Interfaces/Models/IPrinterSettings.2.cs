/*
 * Describes the printer choice for a print job: the available print queues, page sizes,
 * orientations and resolution range, plus the print ticket and capabilities of the selected
 * printer. It raises events when the capabilities, page sizes, margins or chosen size change.
 */
using System;
using System.Collections.Generic;
using System.Printing;

namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    /// <summary>
    /// Receives the four margins in left, top, right, bottom order.
    /// </summary>
    public delegate void MarginChangedHandler(double left, double top, double right, double bottom);

    public interface IPrinterSettings : ISettingsBase
    {
        event Action PrintCapabilitiesChanged;
        /// <summary>
        /// Passes two page size sequences, whose roles the signature leaves unnamed.
        /// </summary>
        event Action<IEnumerable<PageMediaSize>, IEnumerable<PageMediaSize>> PageSizesChanged;
        event MarginChangedHandler MarginChanged;
        event Action SelectedPageSizeChanged;

        int InPrompt { get; }
        int InBuffer { get; }
        int OutBuffer { get; }
        int MinResolution { get; }
        int MaxResolution { get; }
        IEnumerable<PrintQueue> Printers { get; }
        IEnumerable<PageMediaSize> PageSizes { get; }
        bool HasPrinters { get; }
        int SelectedResolution { get; set; }
        IEnumerable<PageOrientation> PageOrientations { get; set; }
        PrintTicket PrintTicket { get; set; }
        PrintQueue SelectedPrinter { get; set; }
        PageMediaSize SelectedPageSize { get; set; }
        PageOrientation SelectedPageOrientation { get; set; }
        PrintCapabilities PrintCapabilities { get; set; }

        void SelectDefaultPrinter();

        void AddPageMediaSize(PageMediaSize pageMediaSize);
    }
}
