using System.Collections.Generic;

using DxONET.Extensibility;
using DxONET.Extensibility.Attributes;
using LandeZa.OpticsPro.Interfaces;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// The print service of the Ctrl+P command: it builds a print session from the selected items,
    /// shows the print window for it and creates the exporter that prints it. Discovered through
    /// the module type export attribute, so the command can import it.
    /// </summary>
    [ExportModuleType]
    public interface IPrintService : IService
    {
        #region Properties

        /// <summary>
        /// Gets the folder under which every print session keeps its rendered images
        /// </summary>
        string TemporaryPrintFilesFolder { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Creates a print session holding the given items
        /// </summary>
        /// <param name="items">The items to print</param>
        /// <returns>The new print session</returns>
        IPrintSession CreatePrintSession(IEnumerable<IDopItem> items);

        /// <summary>
        /// Shows the print window of a session as a modal dialog
        /// </summary>
        /// <param name="printSession">The session to print</param>
        void ShowPrintWindow(IPrintSession printSession);

        /// <summary>
        /// Creates the exporter that prints a session
        /// </summary>
        /// <param name="printSession">The session to print</param>
        /// <returns>The session exporter</returns>
        IPrintSessionExporter CreatePrintSessionExporter(IPrintSession printSession);
        #endregion
    }
}
