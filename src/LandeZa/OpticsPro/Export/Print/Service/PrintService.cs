/*
 * Shared service that runs the print workflow. At start it deletes leftover files from a temporary
 * folder under the user's temp path. It wraps items in print sessions that all use that folder,
 * shows the modal print window for a session, and creates exporters for sessions through the
 * injected factory. The window receives this service so its view model can request an exporter
 * when the user prints.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.IO;
using System.Linq;
using System.Windows;
using DxONET.CorrectionEngine.Settings.Interfaces;
using DxONET.Extensibility;
using DxONET.Logger.Extension;
using DxONET.UI;
using DxONET.UI.Mvvm;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Utils;
using GalaSoft.MvvmLight.Messaging;
using LandeZa.OpticsPro.Export.Print.Properties;

namespace LandeZa.OpticsPro.Export.Print.Service
{
    [Export(typeof(IService))]
    [PartCreationPolicy(CreationPolicy.Shared)]
    internal class PrintService : IPrintService
    {
        #region Fields

        private readonly IPrintWindowFactory printWindowFactory;
        private readonly IPrintSessionExporterFactory printSessionExporterFactory;
        /// <summary>
        /// One folder, named DopPrint under the system temp path, shared by every session this
        /// service creates.
        /// </summary>
        private readonly string temporaryPrintFilesFolder = Path.Combine(Path.GetTempPath(), "DopPrint");

        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="PrintService" /> class.
        /// </summary>
        /// <param name="printWindowFactory">The print window factory.</param>
        [ImportingConstructor]
        public PrintService(IPrintWindowFactory printWindowFactory, IPrintSessionExporterFactory printSessionExporterFactory)
        {
            if (printWindowFactory == null)
            {
                throw new ArgumentNullException("printWindowFactory");
            }

            if (printSessionExporterFactory == null)
            {
                throw new ArgumentNullException("printSessionExporterFactory");
            }

            this.printWindowFactory = printWindowFactory;
            this.printSessionExporterFactory = printSessionExporterFactory;
        }

        #endregion

        #region IService Implementations

        public void InitService()
        {
            // remove session temp files

            try
            {
                // Deletion is recursive, and any failure, such as a file still in use, is
                // swallowed so startup continues.
                if (Directory.Exists(TemporaryPrintFilesFolder))
                {
                    Directory.Delete(TemporaryPrintFilesFolder, true);
                }
            }
            catch
            {
                // ignored 
            }
        }

        /// <summary>
        /// Determines whether this instance can close the service.
        /// </summary>
        /// <returns></returns>
        public bool CanCloseService()
        {
            // Nothing blocks shutdown, and CloseService has nothing to release.
            return true;
        }

        /// <summary>
        /// Closes the service.
        /// </summary>
        public void CloseService()
        {
        }

        #endregion

        #region IPrintService Implementations

        public string TemporaryPrintFilesFolder
        {
            get
            {
                return temporaryPrintFilesFolder;
            }
        }

        public IPrintSession CreatePrintSession(IEnumerable<IDopItem> items)
        {
            // Each item is wrapped as the export item factory does, with the host's correction and
            // statistics services; this command has no export status controller.
            var serviceLocator = Services.Helper.ServiceLocator();
            // Select is deferred, so the PrintItem wrappers and their service lookups are made
            // when the session enumerates the sequence, not here.
            return new PrintSession(items.Select(item => (IPrintItem)new PrintItem(item, null, serviceLocator.GetService<ICorrectionSettingsService>(),
                serviceLocator.GetModule<IProcessingServiceStatistics>())), TemporaryPrintFilesFolder);
        }

        public void ShowPrintWindow(IPrintSession printSession)
        {
            try
            {
                IPrintWindow printWindow = printWindowFactory.CreatePrintWindow(printSession, this);
                // The owner is the main window when an application is running, which lets
                // CenterOwner place the dialog over it.
                printWindow.Owner = Application.Current == null ? null : Application.Current.MainWindow;
                printWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                // ShowDialog blocks until the window closes.
                printWindow.ShowDialog();
            }
            catch (Exception e)
            {
                // Any failure while building or showing the window is logged and swallowed, so the
                // caller never sees an exception.
                Log.Helper.Print().Error(e);
            }
        }

        public IPrintSessionExporter CreatePrintSessionExporter(IPrintSession printSession)
        {
            // Called by the print window's view model when the user confirms printing.
            return printSessionExporterFactory.CreatePrintSessionExporter(printSession);
        }

        #endregion
    }
}
