using System.Windows;
using System.Windows.Documents;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// Generates printable pages: PrepareDocument must run before PageCount, PageSize or any page
    /// generation are used.
    /// </summary>
    public interface IDocumentGenerator
    {
        #region Properties

        /// <summary>
        /// Gets the expected pages count (to be discovered during <see cref="PrepareDocument"/>
        /// </summary>
        int PageCount { get; }

        /// <summary>
        /// Gets the expected page size
        /// </summary>
        Size PageSize { get; }
        #endregion

        #region Methods

        #region IDocumentPaginatorSource Methods

        /// <summary>
        /// Prepares the document to be generated : set the <see cref="PageCount"/> in advance
        /// as well as the <see cref="PageSize"/>
        /// </summary>
        void PrepareDocument();

        /// <summary>
        /// Generates a document page (by number) according to the items selection and the
        /// document page size
        /// </summary>
        /// <param name="pageNumber">The document page number to be generated (from 0 to <see cref="PageCount"/> - 1)</param>
        /// <returns>The generated document page</returns>
        DocumentPage GenerateDocumentPage(int pageNumber);

        /// <summary>
        /// Releases a generated document page
        /// </summary>
        /// <param name="pageNumber">The document page number to be released (from 0 to <see cref="PageCount"/> - 1)</param>
        void ReleaseDocumentPage(int pageNumber);
        #endregion

        #region Document writer related methods

        /// <summary>
        /// Cancels the document generation (aims at spooled document generation)
        /// </summary>
        void CancelDocument();
        #endregion

        #endregion
    }
}
