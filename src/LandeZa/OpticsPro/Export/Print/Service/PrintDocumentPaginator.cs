namespace LandeZa.OpticsPro.Export.Print.Service
{
    #region REFERENCES
    using System;
    using System.Windows.Documents;
    using LandeZa.OpticsPro.Export.Print.Interfaces;
    using LandeZa.OpticsPro.Export.Print.Utils;
    using LandeZa.OpticsPro.Interfaces;
    #endregion REFERENCES

    using global::DxONET.Logger.Extension;

    /// <summary>
    /// creating a new <see cref="DocumentPaginator"/> for a new print job
    /// </summary>
    internal class PrintDocumentPaginator : DocumentPaginator
    {
        #region constants and fields

        /// <summary>
        /// <code>DocumentGenerator</code> used to generate the <code>DocumentPage</code>s for the selected images
        /// </summary>
        private readonly IDocumentGenerator documentGenerator;

        /// <summary>
        /// Snapshot of the selected layout/product to print
        /// </summary>
        private readonly IDopProductDescription productDescription;

        /// <summary>
        /// SelectionManager used to know when the current list changes
        /// </summary>
        private readonly IDopSelectionManager selectionManager;

        private DocumentPage currentPage;

        /// <summary>
        /// Whether or not the document has been cancelled
        /// </summary>
        private bool isCancelled;

        #endregion constants and fields

        #region constructors

        /// <summary>
        /// Initializes a new instance of the PrintDocumentPaginator class
        /// </summary>
        /// <param name="printSession"></param>
        /// <param name="productDescriptionParam"></param>
        /// <param name="selectionManagerParam"></param>
        public PrintDocumentPaginator(IPrintSession printSession, IDopProductDescription productDescriptionParam, IDopSelectionManager selectionManagerParam)
            : this(new PrintDocumentGenerator(printSession), productDescriptionParam, selectionManagerParam)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="documentGenerator">used to generated <code>DocumentPage</code>s</param>
        /// <param name="productDescriptionParam"></param>
        /// <param name="selectionManagerParam">used to know if items are already selected</param>
        /// <exception cref="ArgumentNullException">Throws <see cref="ArgumentNullException"/> if param selectionManagerParam is null</exception>
        internal PrintDocumentPaginator(IDocumentGenerator documentGenerator, IDopProductDescription productDescriptionParam, IDopSelectionManager selectionManagerParam)
        {
            // Only the selection manager is checked; a null generator fails at PrepareDocument
            // below instead of with ArgumentNullException.
            if (selectionManagerParam == null)
            {
                throw new ArgumentNullException("selectionManagerParam");
            }
            selectionManager = selectionManagerParam;
            // Subscribing here means every paginator stays referenced by the selection manager
            // until ReleasePage on the last page or CancelDocument unsubscribes.
            this.selectionManager.CurrentListChanged += this.SelectionManagerOnCurrentListChanged;
            productDescription = productDescriptionParam;
            this.documentGenerator = documentGenerator;
            // The generator is prepared eagerly, so PageCount is meaningful as soon as
            // construction ends.
            this.documentGenerator.PrepareDocument();
            // JobCounter is static and shared by all paginators; it grows by one per job and is
            // reset to 0 only when the current list changes.
            JobCounter++;
        }

        #endregion constructors

        #region DocumentPaginator Members

        /// <summary>
        /// Gets whether or not PageCount is the total number of pages.
        /// </summary>
        public override bool IsPageCountValid
        {
            get
            {
                // Always true because the page count comes from the generator's precomputed layout
                // rather than incremental formatting.
                return true;
            }
        }

        /// <summary>
        /// Gets a count of the number of pages currently formatted.
        /// </summary>
        public override int PageCount
        {
            get
            {
                return this.documentGenerator.PageCount;
            }
        }

        /// <summary>
        /// Gets the suggested size for every page; setting it is not supported.
        /// </summary>
        public override System.Windows.Size PageSize
        {
            get
            {
                return this.documentGenerator.PageSize;
            }

            set
            {
                throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Gets the element being paginated.
        /// </summary>
        public override IDocumentPaginatorSource Source
        {
            get
            {
                // No source element exists; pages are produced by the generator rather than from a
                // visual tree.
                return null;
            }
        }

        /// <summary>
        /// Static counter used by the PrintTicket to increment the document name
        /// </summary>
        internal static int JobCounter { get; private set; }

        /// <summary>
        /// Return the <code>DocumentPage</code> for the selected page
        /// </summary>
        /// <param name="pageNumber">zero based page number</param>
        /// <returns>the <code>DocumentPage</code> for the requested page</returns>
        public override DocumentPage GetPage(int pageNumber)
        {
            // After cancellation the caller receives null rather than a page, so consumers must
            // tolerate a null page.
            if (this.isCancelled)
            {
                return null;
            }

            // Valid range is 0 to PageCount - 1; with zero pages every request throws.
            if (pageNumber < 0 || (pageNumber >= this.PageCount))
            {
                throw new ArgumentOutOfRangeException("pageNumber");
            }

            // Only the latest page is kept, so CancelDocument can dispose just that one.
            this.currentPage = this.documentGenerator.GenerateDocumentPage(pageNumber);
            return this.currentPage;
        }

        /// <summary>
        /// Assist the <code>DocumentPaginator</code> diagnostics in tracking page memory usage
        /// </summary>
        /// <param name="pageNumber"></param>
        public void ReleasePage(int pageNumber)
        {
            if (pageNumber < 0 || (pageNumber >= this.PageCount))
            {
                throw new ArgumentOutOfRangeException("pageNumber");
            }

            this.documentGenerator.ReleaseDocumentPage(pageNumber);
            // Releasing the last page is treated as the end of the job and drops the
            // selection-list subscription; releasing pages out of order could unsubscribe early.
            if (pageNumber == (this.PageCount - 1))
            {
                this.selectionManager.CurrentListChanged -= this.SelectionManagerOnCurrentListChanged;
            }
        }

        #endregion // DocumentPaginator Members


        #region public methods

        /// <summary>
        /// Cancels the current document and unsubscribes from selectionList event handlers
        /// </summary>
        public void CancelDocument()
        {
            this.isCancelled = true;
            // Only the most recently generated page is disposed; earlier pages depend on
            // ReleasePage.
            if (this.currentPage != null)
            {
                this.currentPage.Dispose();
            }

            documentGenerator.CancelDocument();
            // Unsubscribing twice is harmless, so this is fine even if the last page was already
            // released.
            this.selectionManager.CurrentListChanged -= this.SelectionManagerOnCurrentListChanged;
        }

        /// <summary>
        /// ToString implementation
        /// </summary>
        /// <returns>Description of a print job</returns>
        public override string ToString()
        {
            // Example: product "Grid", list "Roll1", counter 3 gives "Grid - Roll1-3"; the writer
            // uses this as the job description.
            return string.Format("{0} - {1}-{2}", productDescription.ProductName, this.selectionManager.CurrentList.Name, JobCounter);
        }

        #endregion public methods

        #region private methods

        /// <summary>
        /// Callback: reset the JobCounter
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="args"></param>
        private void SelectionManagerOnCurrentListChanged(object sender, CurrentListChangedEventArgs args)
        {
            // Zeroed, so the next job created after a list change reads 1 once the constructor
            // increments it.
            JobCounter = 0;
        }

        #endregion private methods
    }
}
