using DxONET.Extensibility;
using DxONET.Extensibility.Attributes;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// Shared module factory of the print window, discovered through the module type export
    /// attribute.
    /// </summary>
    [ExportModuleType]
    public interface IPrintWindowFactory : ISharedModule
    {
        #region Methods

        /// <summary>
        /// Creates the print window of a session
        /// </summary>
        /// <param name="printSession">The session shown and printed by the window</param>
        /// <param name="printService">The service that creates the session exporter</param>
        /// <returns>The print window, not shown yet</returns>
        IPrintWindow CreatePrintWindow(IPrintSession printSession, IPrintService printService);
        #endregion
    }
}
