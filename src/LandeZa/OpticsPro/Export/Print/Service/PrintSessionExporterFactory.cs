namespace LandeZa.OpticsPro.Export.Print.Service
{
    using System.ComponentModel.Composition;

    using LandeZa.OpticsPro.Export.Print.Interfaces;
    using LandeZa.OpticsPro.Interfaces;

    using DxONET.Extensibility;
    using DxONET.Helpers;

    /// <summary>
    /// ISharedModule to provides <code>IPrintSessionExporter</code> implementation
    /// </summary>
    [PartCreationPolicy(CreationPolicy.Shared)]
    public class PrintSessionExporterFactory : IPrintSessionExporterFactory, ISharedModule
    {
        #region fields

        /// <summary>
        /// The <code>IDopProductDescription</code> instance describing the printed layout
        /// </summary>
        private readonly IDopProductDescription productDescription;

        /// <summary>
        /// Used to know if item have already been selected
        /// </summary>
        private readonly IDopSelectionManager selectionManager;

        #endregion fields

        #region constructors

        /// <summary>
        /// Initializes a new instance of the PrintSessionExporterFactory class
        /// </summary>
        [ImportingConstructor]
        public PrintSessionExporterFactory(IDopProductDescription productDescriptionParam, IDopSelectionManager selectionManagerParam)
        {
            // Both dependencies are shared by every exporter this factory creates, since the
            // factory itself is a shared MEF part.
            this.productDescription = productDescriptionParam;
            this.selectionManager = selectionManagerParam;
        }

        #endregion constructors

        #region IPrintSessionExporterFactory Members

        public IPrintSessionExporter CreatePrintSessionExporter(IPrintSession printSession)
        {
            // Each call creates a new exporter; the writer factory and dispatcher helper are
            // singletons.
            return new PrintSessionExporter(printSession, this.productDescription, this.selectionManager, PrinterDocumentWriterFactory.Instance, DispatcherHelper.Instance);
        }

        #endregion
    }
}
