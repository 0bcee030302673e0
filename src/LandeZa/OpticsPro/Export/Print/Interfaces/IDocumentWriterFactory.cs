using System.Printing;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
        /// <summary>
        /// Creates a <see cref="IDocumentWriter"/> depending on the application host service
        /// </summary>
        public interface IDocumentWriterFactory
        {
            /// <summary>
            /// Creates a document writer
            /// </summary>
            /// <param name="printQueue">The printQueue to compute the spooled document on</param>
            /// <returns></returns>
            IDocumentWriter CreateDocumentWriter(PrintQueue printQueue);
    }
}
