/*
 * Supplies the task that runs a print session, wrapping every session in a LegacyExportTask.
 */
using Dop.Export.Interfaces.Session;
using Dop.Export.Interfaces.Tasks;

namespace LandeZa.OpticsPro.Export.Print.Plugin
{
    internal class PrintExportTaskFactory : IExportTaskFactory
    {
        #region IExportTaskFactory Members

        /// <summary>
        /// This factory always reports itself as the highest-priority task source.
        /// </summary>
        public bool IsHighestPriorityTask
        {
			get { return true; }
        }

        public IExportTask Create(IExportSession exportSession)
        {
            return new LegacyExportTask(exportSession);
        }

        #endregion
    }
}
