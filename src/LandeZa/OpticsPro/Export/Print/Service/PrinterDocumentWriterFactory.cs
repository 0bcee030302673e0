/*
 * Singleton factory that hands out a new PrinterDocumentWriter bound to the given print queue on
 * every call, with no caching or checks of its own.
 */
namespace LandeZa.OpticsPro.Export.Print.Service
{
    #region Using Directives

    using System.Printing;

    using LandeZa.OpticsPro.Export.Print.Interfaces;

    using DxONET;

    #endregion // Using Directives

    public class PrinterDocumentWriterFactory : SingletonProviderBase<PrinterDocumentWriterFactory>, IDocumentWriterFactory
    {
        #region Methods

        public IDocumentWriter CreateDocumentWriter(PrintQueue printQueue)
        {
            return new PrinterDocumentWriter(printQueue);
        }

        #endregion // Methods
    }
}
