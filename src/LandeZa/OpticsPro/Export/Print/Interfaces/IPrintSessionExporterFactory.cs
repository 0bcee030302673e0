using DxONET.Extensibility;
using DxONET.Extensibility.Attributes;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// Shared module factory, discovered through the module type export attribute.
    /// </summary>
    [ExportModuleType]
    public interface IPrintSessionExporterFactory : ISharedModule
    {
        #region Methods

        /// <summary>
        /// Creates a print session exporter from a named session
        /// </summary>
        /// <param name="printSession">Session used for export.</param>
        /// <returns>Report exporter.</returns>
        IPrintSessionExporter CreatePrintSessionExporter(IPrintSession printSession);
        #endregion
    }
}
