using System.Printing;
using System.Windows.Documents.Serialization;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// The spooled document writer interface
    /// </summary>
    public interface IDocumentWriter
    {
        #region Events
        /// <summary>
        /// Occurs when the writing document progress has changed
        /// </summary>
        event WritingProgressChangedEventHandler WritingProgressChanged;

        /// <summary>
        /// Occurs when the document in being written
        /// </summary>
        event WritingCompletedEventHandler WritingCompleted;

        /// <summary>
        /// Occurs when the user cancels a print job
        /// </summary>
        event WritingCancelledEventHandler WritingCancelled;
        #endregion

        #region Methods

        /// <summary>
        /// Writes a document paginator (ie a collection of <see cref="System.Windows.Documents.DocumentPage"/> asynchronously.
        /// Raises the <see cref="WritingProgressChanged"/>, <see cref="WritingCompleted"/> and <see cref="WritingCancelled"/> events
        /// </summary>
        /// <param name="documentPaginator">The document paginator to be written</param>
        /// <param name="printTicket">The print ticket to print the document</param>
        void WriteAsync(System.Windows.Documents.DocumentPaginator documentPaginator, PrintTicket printTicket);

        /// <summary>
        /// Cancels the spooled document writing
        /// </summary>
        void CancelAsync();
        #endregion
    }
}
