using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.IO;
using System.Windows;
using DxONET.Extensibility;
using DxONET.Logger.Extension;
using DxONET.UI;
using DxONET.UI.Mvvm;
using LandeZa.OpticsPro.Interfaces;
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
            return new PrintSession(items);
        }

        public void ShowPrintWindow(IPrintSession printSession)
        {
            try
            {
                IPrintWindow printWindow = printWindowFactory.CreatePrintWindow(printSession, this);
                printWindow.Owner = Application.Current == null ? null : Application.Current.MainWindow;
                printWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner;
                printWindow.ShowDialog();
            }
            catch (Exception e)
            {
                Log.Helper.Print().Error(e);
            }
        }

        public IPrintSessionExporter CreatePrintSessionExporter(IPrintSession printSession)
        {
            IPrintSessionExporter printSessionExporter = printSessionExporterFactory.CreatePrintSessionExporter(printSession);
            return printSessionExporter;
        }

        #endregion
    }
}
