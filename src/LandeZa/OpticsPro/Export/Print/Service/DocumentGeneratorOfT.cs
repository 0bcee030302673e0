/*
 * Turns a print session into laid-out WPF document pages. PrepareDocument must run first: it
 * creates one PageViewModel per page, numbered from 1, all sharing the session and a bitmap
 * provider factory made from the type argument. GenerateDocumentPage then lays out a PageView for
 * a zero-based index, and ReleaseDocumentPage frees that page's images once it is printed.
 * CancelDocument dequeues print processing work and empties the page list. Page count and page
 * size are read live from the session on every access.
 */
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
using LandeZa.OpticsPro.Export.Print.ViewModels;
using LandeZa.OpticsPro.Export.Print.Views;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.Processing;
using DxONET.Extensibility;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Documents;

namespace LandeZa.OpticsPro.Export.Print.Service
{
    internal abstract class DocumentGenerator<TImageProviderFactory> : IDocumentGenerator where TImageProviderFactory : IPrintBitmapProviderFactory, new()
    {
        #region Fields

        private readonly IPrintBitmapProviderFactory bitmapProviderFactory;
        private readonly List<PageViewModel> pages;
        private readonly IPrintSession printSession;

        #endregion

        #region Constructors

        protected DocumentGenerator(IPrintSession printSession)
        {
            // The bitmap provider factory comes from the type argument's parameterless
            // constructor, one per generator.
            bitmapProviderFactory = new TImageProviderFactory();
            pages = new List<PageViewModel>();

            if (printSession == null)
            {
                throw new ArgumentNullException("printSession");
            }

            this.printSession = printSession;
        }

        #endregion

        #region IDocumentGenerator Implementations

        public int PageCount
        {
            get
            {
                return printSession.ComputePageCount();
            }
        }

        public Size PageSize
        {
            get
            {
                // Missing printer page dimensions fall back to 0. In landscape the dimensions
                // swap, so an 816 by 1056 page is reported as 1056 by 816.
                var size = new Size(printSession.Settings.PrinterSettings.SelectedPageSize.Width.GetValueOrDefault(0), printSession.Settings.PrinterSettings.SelectedPageSize.Height.GetValueOrDefault(0));

                if (printSession.Settings.PrinterSettings.SelectedPageOrientation == System.Printing.PageOrientation.Landscape)
                {
                    return new Size(size.Height, size.Width);
                }
                else
                {
                    return new Size(size.Width, size.Height);
                }
            }
        }

        public void PrepareDocument()
        {
            // A second call throws unless CancelDocument has emptied the list. With a page count
            // of 0 the list stays empty, so this guard cannot detect a repeat call.
            if (pages.Count != 0)
            {
                throw new ApplicationException("PrepareDocument already called");
            }

            int pageCount = PageCount;

            foreach (var pageNumber in Enumerable.Range(1, pageCount))
            {
                pages.Add(new PageViewModel(printSession, bitmapProviderFactory, pageNumber));
            }
        }

        public DocumentPage GenerateDocumentPage(int pageNumber)
        {
            // The index is zero-based while page view models are numbered from 1, so index 0 holds
            // page 1. An index outside the prepared range throws.
            var page = pages[pageNumber];
            page.RequestImages();
            var pageView = new PageView { DataContext = page, Width = PageSize.Width, Height = PageSize.Height };
            // Measure, Arrange and UpdateLayout force a synchronous layout pass, so the visual has
            // its final size before it is wrapped in a DocumentPage.
            pageView.Measure(PageSize);
            pageView.Arrange(new Rect(0, 0, pageView.Width, pageView.Height));
            pageView.UpdateLayout();

            // The page size serves as the page, bleed and content box alike.
            var size = new Rect(PageSize);
            return new DocumentPage(pageView, PageSize, size, size);
        }

        public void ReleaseDocumentPage(int pageNumber)
        {
            // Ensure we release the images for previously printed pages
            if (pages != null && pageNumber >= 0 && pageNumber < pages.Count)
            {
                pages[pageNumber].Cleanup();
            }
        }

        public void CancelDocument()
        {
            var processingService = ServiceLocatorHelperExtension.ServiceLocator(Services.Helper).GetModule<IProcessingService>(null);
            var printProcessingItems = processingService.GetItems<PrintProcessingItem>();
            processingService.RemoveItemsFromQueue(printProcessingItems);

            foreach (var page in pages)
            {
                page.Cleanup();
            }

            pages.Clear();
        }

        #endregion
    }
}
