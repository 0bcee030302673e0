// Stand-in for the host's Dop.Processing.ProcessingSource: what a catalogue item is processed
// from (its file and correction settings), as handed to the processing queue.
using Dop.Export.Interfaces.ExportStatus;

using DxONET.CorrectionEngine.Settings.Interfaces;

using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Processing;

namespace Dop.Processing
{
    public class ProcessingSource : IProcessingSource
    {
        public ProcessingSource(IDopItem dopItem, ICorrectionSettingsService correctionSettingsService, IExportStatusController exportStatusController)
        {
        }

        public string Name { get; private set; }
    }
}
