using System;
using System.Collections.Generic;
using System.Printing;

using Dop.Export.Interfaces.Session;
using LandeZa.OpticsPro.Interfaces.Processing;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    public interface IPrintSession : IExportSession
    {
        #region Events

        /// <summary>
        /// Occurs when an item was processed
        /// </summary>
        event Action<IProcessingItem> ItemProcessed;
        #endregion

        #region Properties

        /// <summary>
        /// Gets items collection (<see cref="IPrintItem"/>)
        /// </summary>
        IEnumerable<IPrintItem> Items { get; }

        /// <summary>
        /// Gets print settings
        /// </summary>
        IPrintSettings Settings { get; }

        /// <summary>
        /// Gets items count
        /// </summary>
        int ItemCount { get; }
        /// <summary>
        /// Folder where print renders are written; the corrected bitmap providers require it to be
        /// non-empty.
        /// </summary>
        string SessionPrintFilesFolder { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Computes the printed pages count, from the session items layout settings
        /// </summary>
        /// <returns>The expected printed pages count</returns>
        int ComputePageCount();

        /// <summary>
        /// Find the print job by name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        PrintSystemJobInfo FindJob(string name);
        #endregion
    }

}
