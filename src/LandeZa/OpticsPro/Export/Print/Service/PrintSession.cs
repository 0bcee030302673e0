namespace LandeZa.OpticsPro.Export.Print.Service
{
    #region REFERENCES

    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Printing;

    using LandeZa.OpticsPro.Export.Print.Interfaces;
    using LandeZa.OpticsPro.Export.Print.Utils;
    using LandeZa.OpticsPro.Interfaces.Processing;

    using global::Dop.Export.Interfaces.ExportItem;
    using global::Dop.Export.Interfaces.Session;

    using global::DxONET.Helpers;
    using global::DxONET.Logger.Extension;
    #endregion REFERENCES

    /// <summary>
    /// Global settings for one printing session
    /// </summary>
    internal class PrintSession : IPrintSession
    {
        #region fields

        /// <summary>
        /// The folder that contains XML and XPS documents for the running print session
        /// </summary>
        private readonly string sessionPrintFilesFolder;

        /// <summary>
        /// Container used to access all print items
        /// </summary>
        private readonly IList<IPrintItem> items = new List<IPrintItem>();

        /// <summary>
        /// Provides user settings such as layout, number of copies etc.
        /// </summary>
        private IPrintSettings settings = new PrintSettings();

        #endregion fields

        #region constructors

        public PrintSession(IEnumerable<IPrintItem> printItems, string rootPrintFilesFolder)
        {
            if (printItems == null)
            {
                throw new ArgumentNullException("printItems");
            }

            foreach (var printItem in printItems)
            {
                // The session subscribes to every item and drops each subscription once that item
                // reaches a final status.
                printItem.ProcessingItemStatusChanged += this.OnProcessingItemStatusChanged;
                this.items.Add(printItem);
            }

            try
            {
                // A random subfolder name keeps concurrent sessions from sharing files.
                this.sessionPrintFilesFolder = Path.Combine(rootPrintFilesFolder, Path.GetRandomFileName());
                Directory.CreateDirectory(this.sessionPrintFilesFolder);
            }
            catch (Exception e)
            {
                // Creation failure is only logged; the session still exists and later file writes
                // into the folder can fail.
                Log.Helper.Print().Error(e, "Could not create the folder for printed images");
            }
        }

        #endregion constructors

        #region public methods

        /// <summary>
        /// Gets the user settings of this print session
        /// </summary>
        public IPrintSettings Settings
        {
            get
            {
                return this.settings;
            }

            internal set
            {
                this.settings = value;
            }
        }

        #endregion

        #region private methods

        private void OnProcessingItemStatusChanged(IPrintItem printItem)
        {
            if (printItem != null)
            {
                // Assumes ProcessingItem was already created for this item, since the event is
                // raised only by its processing item.
                var status = printItem.ProcessingItem.Status;
                if (status == ProcessingItemStatus.DevelopDone || status == ProcessingItemStatus.ExportDone || status == ProcessingItemStatus.Discarded
                    || status == ProcessingItemStatus.Error)
                {
                    this.RaiseItemProcessed(printItem.ProcessingItem);
                    printItem.ProcessingItemStatusChanged -= this.OnProcessingItemStatusChanged;
                }
            }
        }

        #endregion
        #region IPrintSession Members

        public event Action<IProcessingItem> ItemProcessed;

        /// <summary>
        /// Gets all <code>IExportItem</code> items selected
        /// </summary>
        public IEnumerable<IExportItem> ExportItems
        {
            get
            {
                return this.Items;
            }
        }

        /// <summary>
        /// Gets all <code>IPrintItem</code> items selected
        /// </summary>
        public IEnumerable<IPrintItem> Items
        {
            get
            {
                return this.items;
            }
        }

        /// <summary>
        /// From <code>IExportSession</code> interface its <code>ItemEnumerator</code> model, what makes up the items to export
        /// </summary>
        public int ItemCount
        {
            get
            {
                return this.items.Count;
            }
        }

        /// <summary>
        /// gets the folder where the XPS and XML files for the running session are saved
        /// </summary>
        public string SessionPrintFilesFolder
        {
            get
            {
                return this.sessionPrintFilesFolder;
            }
        }

        /// <summary>
        /// A method to compute how many pages will be needed to output all the user selection in the user defined layout
        /// </summary>
        public int ComputePageCount()
        {
            // Example: 10 items on a 2 x 3 grid give ceil(10 / 6) = 2 pages; zero items give 0
            // pages.
            return (int)Math.Ceiling((double)this.ItemCount / (double)(this.Settings.LayoutSettings.Columns * this.Settings.LayoutSettings.Rows));
        }

        public PrintSystemJobInfo FindJob(string jobName)
        {
            // Returns null when no job on the selected printer has this name; if several match,
            // the first is returned.
            return this.Settings.PrinterSettings.SelectedPrinter.GetPrintJobInfoCollection().FirstOrDefault<PrintSystemJobInfo>(j => j.Name == jobName);
        }

        #endregion

        #region IDisposable Members

        public void Dispose()
        {
            // Only this session's folder is deleted; the shared root print folder stays for the
            // other sessions.
            DirectoryHelper.Instance.TryDeleteDirectory(this.sessionPrintFilesFolder, true);
        }

        #endregion

        #region private methods

        private void RaiseItemProcessed(IProcessingItem sender)
        {
            var handler = this.ItemProcessed;
            if (handler != null)
            {
                handler(sender);
            }
        }

        #endregion
    }
}
