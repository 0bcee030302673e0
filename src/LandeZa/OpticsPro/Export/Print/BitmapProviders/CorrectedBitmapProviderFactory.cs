/*
 * Creates one CorrectedBitmapProvider per print item. Every provider shares the print folder given
 * at construction, and the processing service is looked up from the service locator on each call.
 */
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
using LandeZa.OpticsPro.Interfaces.Processing;
using DxONET.Extensibility;

namespace LandeZa.OpticsPro.Export.Print.BitmapProviders
{
    public class CorrectedBitmapProviderFactory : IPrintBitmapProviderFactory
    {
        #region Internals

        readonly string sessionPrintFolder;

        /// <summary>
        /// The folder is not checked here; a null or empty folder fails only when
        /// CreateBitmapProvider builds a provider.
        /// </summary>
        public CorrectedBitmapProviderFactory(string sessionPrintFolder)
        {
            this.sessionPrintFolder = sessionPrintFolder;
        }

        #endregion

        #region IPrintBitmapProviderFactory Implementation

        public IPrintBitmapProvider CreateBitmapProvider(IPrintItem printItem)
        {
            var processingService = Services.Helper.ServiceLocator().GetModule<IProcessingService>();
            return new CorrectedBitmapProvider(printItem, processingService, sessionPrintFolder);
        }

        #endregion
    }
}
