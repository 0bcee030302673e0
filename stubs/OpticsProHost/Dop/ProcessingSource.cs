// Stand-in for the host's Dop.Processing.ProcessingSource: what a catalogue item is processed
// from (its file and correction settings), as handed to the processing queue.
using System;
using System.IO;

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
            if (dopItem == null)
            {
                throw new ArgumentNullException("dopItem");
            }

            // The status controller may be null (legacy print command).
            DopItem = dopItem;
            CorrectionSettingsService = correctionSettingsService;
            ExportStatusController = exportStatusController;
        }

        public IDopItem DopItem { get; private set; }

        public ICorrectionSettingsService CorrectionSettingsService { get; private set; }

        public IExportStatusController ExportStatusController { get; private set; }

        public string FilePath
        {
            get { return DopItem.Source == null ? null : DopItem.Source.FilePath; }
        }

        public string Name
        {
            get
            {
                var source = DopItem.Source;
                if (source == null)
                {
                    return string.Empty;
                }

                return !string.IsNullOrEmpty(source.Name) ? source.Name : Path.GetFileName(source.FilePath ?? string.Empty);
            }
        }
    }
}
