/*
 * Creates print sessions from export items, with every session keeping its files under the root
 * folder given at construction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Dop.Export.Interfaces.ExportItem;
using Dop.Export.Interfaces.Session;
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Service;

namespace LandeZa.OpticsPro.Export.Print.Plugin
{
    internal class PrintExportSessionFactory : IExportSessionFactory
    {
        private readonly string rootPrintFilesFolder;
        public PrintExportSessionFactory(string rootPrintFilesFolder)
        {
            this.rootPrintFilesFolder = rootPrintFilesFolder;
        }

        #region IExportSessionFactory Members

        public IExportSession Create(IEnumerable<IExportItem> items)
		{
            // Cast is lazy, so an item that is not an IPrintItem throws InvalidCastException only
            // when the session enumerates the items, not when this call returns.
            return new PrintSession(items.Cast<IPrintItem>(), rootPrintFilesFolder);
        }

        public IExportSession Create(IExportSession exportSession, IEnumerable<IExportItem> items)
        {
            // A print session cannot be derived from an existing session, so callers of this
            // overload always get NotSupportedException.
            throw new NotSupportedException();
        }

        #endregion
    }
}
