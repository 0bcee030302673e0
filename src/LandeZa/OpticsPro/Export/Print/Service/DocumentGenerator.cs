/*
 * Turns a print session into WPF document pages. PrepareDocument must run first. It builds one
 * page view model per page, and GenerateDocumentPage and ReleaseDocumentPage then address that
 * list by zero-based index. Each generated page is a PageView laid out at PageSize, which rereads
 * the session's selected paper and orientation on every call. CancelDocument drops queued export
 * processing items, cleans up every page and empties the list, after which PrepareDocument can run
 * again.
 */
namespace LandeZa.OpticsPro.Export.Print.Service
{
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Documents;

    using Dop.Export.Common;

    using LandeZa.OpticsPro.Export.Print.Interfaces;
    using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
    using LandeZa.OpticsPro.Export.Print.ViewModels;
    using LandeZa.OpticsPro.Export.Print.Views;
    using LandeZa.OpticsPro.Interfaces.Processing;

    using DxONET.Extensibility;

    #endregion

    internal abstract class DocumentGenerator : IDocumentGenerator
    {
        #region Fields

        private readonly IPrintBitmapProviderFactory bitmapProviderFactory;
        private readonly IPrintSession printSession;
        /// <summary>
        /// Page view models in page order. The list is empty until PrepareDocument runs and again
        /// after CancelDocument, and PrepareDocument checks that emptiness to reject a second call.
        /// </summary>
        private readonly List<PageViewModel> pages = new List<PageViewModel>();

        #endregion // Fields

        #region Constructors

        protected DocumentGenerator(IPrintSession printSession, IPrintBitmapProviderFactory bitmapProviderFactory)
        {
            if (printSession == null)
            {
                throw new ArgumentNullException("printSession");
            }

            if (bitmapProviderFactory == null)
            {
                throw new ArgumentNullException("bitmapProviderFactory");
            }

            this.printSession = printSession;
            this.bitmapProviderFactory = bitmapProviderFactory;
        }

        #endregion // Constructors

        #region Properties

        public int PageCount
        {
            get
            {
                // Asked of the session on every read rather than cached, so it can differ from the
                // number of pages PrepareDocument built.
                return this.printSession.ComputePageCount();
            }
        }

        public Size PageSize
        {
            get
            {
                // An unset width or height counts as 0. In landscape the two are swapped, so an
                // 816 by 1056 selection yields 1056 by 816.
                var pageSize = new Size(this.printSession.Settings.PrinterSettings.SelectedPageSize.Width ?? 0, this.printSession.Settings.PrinterSettings.SelectedPageSize.Height ?? 0);
                if (this.printSession.Settings.PrinterSettings.SelectedPageOrientation == System.Printing.PageOrientation.Landscape)
                {
                    return new Size(pageSize.Height, pageSize.Width);
                }

                return new Size(pageSize.Width, pageSize.Height);
            }
        }

        #endregion // Properties

        #region Methods

        public void PrepareDocument()
        {
            if (this.pages.Count != 0)
            {
                throw new ApplicationException("PrepareDocument already called");
            }

            var pageCount = this.PageCount;

            // Page numbers handed to the view models start at 1 while the list index starts at 0,
            // so list entry 0 holds page 1. A page count of 0 builds no pages.
            var pageNumbers = Enumerable.Range(1, pageCount);

            foreach (var pageNumber in pageNumbers)
            {
                this.pages.Add(new PageViewModel(this.printSession, this.bitmapProviderFactory, pageNumber));
            }
        }

        public DocumentPage GenerateDocumentPage(int pageNumber)
        {
            // The list indexer is used without a check, so this throws if PrepareDocument has not
            // run or the index is outside the list.
            PageViewModel page = this.pages[pageNumber];
            page.RequestImages();
            var pageView = new PageView { DataContext = page, Width = this.PageSize.Width, Height = this.PageSize.Height };
            // Measure, Arrange and UpdateLayout run before the view is wrapped, so it carries its
            // final layout at the page size.
            pageView.Measure(this.PageSize);
            pageView.Arrange(new Rect(0, 0, pageView.Width, pageView.Height));
            pageView.UpdateLayout();

            var pageSizeRect = new Rect(this.PageSize);
            return new DocumentPage(pageView, this.PageSize, pageSizeRect, pageSizeRect);
        }

        public void ReleaseDocumentPage(int pageNumber)
        {
            // Indexes outside the list are ignored rather than throwing, unlike in
            // GenerateDocumentPage.
            if (this.pages != null && pageNumber >= 0 && pageNumber < this.pages.Count)
            {
                this.pages[pageNumber].Cleanup();
            }
        }

        public void CancelDocument()
        {
            var processingService = Services.Helper.ServiceLocator().GetModule<IProcessingService>();

            var items = processingService.GetItems<ExportProcessingItem>();
            processingService.RemoveItemsFromQueue(items);

            foreach (var page in this.pages)
            {
                page.Cleanup();
            }

            this.pages.Clear();
        }

        #endregion // Methods
    }
}
