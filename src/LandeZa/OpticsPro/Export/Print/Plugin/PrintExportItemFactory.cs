/*
 * Turns each selected item into a print item, passing it the status controller, correction
 * settings and processing statistics it needs.
 */
using Dop.Export.Interfaces.ExportItem;
using Dop.Export.Interfaces.ExportStatus;
using LandeZa.OpticsPro.Export.Print.Service;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Processing;
using DxONET.CorrectionEngine.Settings.Interfaces;
using PostSharp.Patterns.Contracts;
using PrintItem = LandeZa.OpticsPro.Export.Print.Service.PrintItem;

namespace LandeZa.OpticsPro.Export.Print.Plugin
{
    internal class PrintExportItemFactory : IExportItemFactory
    {
        #region IExportItemFactory Members

        /// <summary>
        /// The PostSharp NotNull contracts reject null arguments before PrintItem is constructed.
        /// </summary>
        public IExportItem Create([NotNull] IDopItem dopItem, [NotNull] IExportStatusController exportStatusController,
			[NotNull] ICorrectionSettingsService correctionSettingsService, [NotNull] IProcessingServiceStatistics processingServiceStatistics)
		{
            return new PrintItem(dopItem, exportStatusController, correctionSettingsService, processingServiceStatistics);
        }

        #endregion
    }
}
