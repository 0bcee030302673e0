// Stand-in for the host's Dop.Export.Common: the base export item (wraps a catalogue item), the
// processing item an export queues, and the export window description.
using System;
using System.Collections.Generic;
using System.Windows;

using Dop.Export.Interfaces.Control;
using Dop.Export.Interfaces.ExportItem;
using Dop.Export.Interfaces.ExportStatus;

using DxONET.CorrectionEngine.Settings.Interfaces;

using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.OutputSettings;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.Interfaces.Thumbnail;

namespace Dop.Export.Common
{
    public class ExportWindowDescription : IWindowDescription
    {
        public bool CanResize { get; set; }

        public Size MinSize { get; set; }
    }

    public class ExportItem : IExportItem
    {
        /// <summary>
        /// This stub's constructor ignores every argument, so DopItem, ExportStatusController, Name
        /// and SourcePath stay null, whereas the host's item keeps the catalogue item it wraps.
        /// </summary>
        public ExportItem(IDopItem dopItem, IExportStatusController exportStatusController,
            ICorrectionSettingsService correctionSettingsService, IProcessingServiceStatistics processingServiceStatistics)
        {
        }

        public IDopItem DopItem { get; private set; }

        public IExportStatusController ExportStatusController { get; private set; }

        public string Name { get; private set; }

        public string SourcePath { get; private set; }

        public IThumbnail GetThumbnail()
        {
            return null;
        }
    }

    public class ExportProcessingItem : INotifiableProcessingItem
    {
        public ExportProcessingItem(IProcessingSource processingSource, IFileOutputSettings[] outputSettings, IProcessingServiceStatistics processingServiceStatistics)
        {
        }

        public event Action<IProcessingItem, ProcessingItemStatus> ProcessingItemStatusChanged
        {
            add { }
            remove { }
        }

        public IProcessingSource ProcessingSource { get; private set; }

        public IEnumerable<IFileOutputSettings> OutputSettings { get; private set; }

        public ProcessingItemStatus Status { get; private set; }

        public IEnumerable<Exception> Errors { get; private set; }
    }
}
