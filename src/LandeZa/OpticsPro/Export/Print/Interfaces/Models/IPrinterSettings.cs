/*
 * Describes the printer choice for a print job: the available print queues, page sizes,
 * orientations and resolution range, plus the print ticket and capabilities of the selected
 * printer. It raises events when the capabilities, page sizes, margins or chosen size change.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    using System;
    using System.Collections.Generic;
    using System.Printing;

    /// <summary>
    /// Delegate specifying a margin has changed.
    /// Receives the four margins in left, top, right, bottom order.
    /// </summary>
    /// <param name="left">The new left margin.</param>
    /// <param name="top">The new top margin.</param>
    /// <param name="right">The new right margin.</param>
    /// <param name="bottom">The new bottom margin.</param>
    public delegate void MarginChangedHandler(double left, double top, double right, double bottom);

    /// <summary>
    /// Interface defining printer settings.
    /// </summary>
    public interface IPrinterSettings : ISettingsBase
    {
        /// <summary>
        /// Event raised when the printer settings are updated.
        /// </summary>
        event Action PrintCapabilitiesChanged;

        /// <summary>
        /// Event raised when the page sizes list have changed.
        /// Passes two page size sequences, whose roles the signature leaves unnamed.
        /// </summary>
        event Action<IEnumerable<PageMediaSize>, IEnumerable<PageMediaSize>> PageSizesChanged;

        /// <summary>
        /// Event raised when the printer minimum page change.
        /// </summary>
        event MarginChangedHandler MarginChanged;

        /// <summary>
        /// Event that is raised when the selected page size has changed.
        /// </summary>
        event Action SelectedPageSizeChanged;

        /// <summary>
        /// Gets the number of prompt (Prompt impression preview).
        /// </summary>
        int InPrompt { get; }

        /// <summary>
        /// Gets the number of InBuffer (InBuffer impression preview).
        /// This number represents the number of acceptable print jobs in the print buffer.
        /// If InBuffer is 0, then the printer will be considered as busy and the error
        /// EN_ACCEPTED_BUT_BUSY_FOREVER will be display.
        /// </summary>
        int InBuffer { get; }

        /// <summary>
        /// Gets the number of OutBuffer (OutBuffer impression preview).
        /// This number represents the number of acceptable print jobs in the printer's waiting line.  
        /// If OutBuffer is 0, the printer will be considered as busy and the error
        /// EN_BUSY_BUT_ACCEPTING_JOBS will be display.
        /// If the preferences InBuffer and OutBuffer are not defined or are null, they will
        /// be considered as equal to 1. 
        /// </summary>
        int OutBuffer { get; }

        /// <summary>
        /// Gets the miminum printer resolution.
        /// </summary>
        int MinResolution { get; }

        /// <summary>
        /// Gets the maximum resolution.
        /// </summary>
        int MaxResolution { get; }

        /// <summary>
        /// Gets the list of printers.
        /// </summary>
        IEnumerable<PrintQueue> Printers { get; }

        /// <summary>
        /// Gets the list of page sizes for the selected printer and orientation.
        /// </summary>
        IEnumerable<PageMediaSize> PageSizes { get; } 

        /// <summary>
        /// Gets a value indicating whether printers are available or not.
        /// </summary>
        bool HasPrinters { get; } 

        /// <summary>
        /// Gets or sets the selected printer resolution.
        /// </summary>
        int SelectedResolution { get; set; }
         
        /// <summary>
        /// Gets or sets the page orientations for the selected printer.
        /// </summary>
        IEnumerable<PageOrientation> PageOrientations { get; set; }

        /// <summary>
        /// Gets or sets the print ticket. 
        /// The print ticket contains all information needed to print. 
        /// Tt's an XML file built according the intial's print capabilities.
        /// </summary>
        PrintTicket PrintTicket { get; set; }

        /// <summary>
        /// Gets or sets the selected printer.
        /// </summary>
        PrintQueue SelectedPrinter { get; set; }
         
        /// <summary>
        /// Gets or sets the selected page size for the current printer.
        /// </summary>
        PageMediaSize SelectedPageSize { get; set; }

        /// <summary>
        /// Gets or sets the selected page orientation for the current printer.
        /// </summary>
        PageOrientation SelectedPageOrientation { get; set; }

        /// <summary>
        /// Gets or sets the print capabilities for the current printer.
        /// </summary>
        PrintCapabilities PrintCapabilities { get; set; }

        /// <summary>
        /// Select the default printer.
        /// If no default printer can be found then choose the first one 
        /// in the list.
        /// </summary>
        void SelectDefaultPrinter();

        /// <summary>
        /// Adds a page media size to the list.
        /// </summary>
        /// <param name="pageMediaSize">The page media size to add.</param>
        void AddPageMediaSize(PageMediaSize pageMediaSize);
    }
}
