// Stand-in for the host's Dop.Export.Interfaces: the export framework contracts an export
// plug-in implements (plug-in, item/session/control/task factories, progression formatter and
// window options) and the ones it is given (status controller). Interfaces only.
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;

using Dop.Export.Interfaces.ActionCommand;
using Dop.Export.Interfaces.Control;
using Dop.Export.Interfaces.ExportItem;
using Dop.Export.Interfaces.ExportStatus;
using Dop.Export.Interfaces.Session;
using Dop.Export.Interfaces.Tasks;

using DxONET.CorrectionEngine.Settings.Interfaces;

using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Processing;
using LandeZa.OpticsPro.Interfaces.Progression;
using LandeZa.OpticsPro.Interfaces.Thumbnail;

namespace Dop.Export.Interfaces
{
    /// <summary>
    /// An export plug-in: the host finds it by its MEF export and drives an export with its
    /// factories.
    /// </summary>
    public interface IExportPlugin
    {
        IDescription Description { get; }

        IExportCommandDescriptor CommandDescriptor { get; }

        IExportItemFactory ExportItemFactory { get; }

        IExportControlFactory ExportControlFactory { get; }

        IExportSessionFactory ExportSessionFactory { get; }

        IExportTaskFactory ExportTaskFactory { get; }

        IActionCommandFactory ActionCommandFactory { get; }

        IProgressionWindowOptions ProgressionWindowOptions { get; }

        IProgressionFormatter ProgressionFormatter { get; }
    }

    public interface IDescription
    {
        string Name { get; }
    }

    /// <summary>
    /// The menu entry and shortcut the host creates for the plug-in.
    /// </summary>
    public interface IExportCommandDescriptor
    {
        string Text { get; }

        Key Key { get; }

        ModifierKeys Modifiers { get; }
    }

    public interface IProgressionFormatter
    {
        string FormatTitle(IProgression progression);

        string FormatSubtitle(IProgression progression);

        string FormatProgression(IProgression progression);
    }

    public interface IProgressionWindowOptions
    {
        bool CreateCustomThread { get; }

        bool ShowModalProgressWindow { get; }
    }
}

namespace Dop.Export.Interfaces.ActionCommand
{
    /// <summary>
    /// Makes the extra commands a plug-in offers after an export (none for print).
    /// </summary>
    public interface IActionCommandFactory
    {
    }
}

namespace Dop.Export.Interfaces.Control
{
    public interface IWindowDescription
    {
        bool CanResize { get; }

        Size MinSize { get; }
    }

    public interface IExportControlFactory
    {
        IWindowDescription CreateWindowDescription(IExportSession session);

        FrameworkElement Create(IExportSession exportSession);
    }
}

namespace Dop.Export.Interfaces.ExportStatus
{
    /// <summary>
    /// Records the export status of catalogue items; the plug-in only passes it on.
    /// </summary>
    public interface IExportStatusController
    {
    }
}

namespace Dop.Export.Interfaces.ExportItem
{
    public interface IExportItem
    {
        string Name { get; }

        string SourcePath { get; }

        IThumbnail GetThumbnail();
    }

    public interface IExportItemFactory
    {
        IExportItem Create(IDopItem dopItem, IExportStatusController exportStatusController,
            ICorrectionSettingsService correctionSettingsService, IProcessingServiceStatistics processingServiceStatistics);
    }
}

namespace Dop.Export.Interfaces.Session
{
    public interface IExportSession : IDisposable
    {
        IEnumerable<IExportItem> ExportItems { get; }

        int ItemCount { get; }
    }

    public interface IExportSessionFactory
    {
        IExportSession Create(IEnumerable<IExportItem> items);

        IExportSession Create(IExportSession exportSession, IEnumerable<IExportItem> items);
    }
}

namespace Dop.Export.Interfaces.Tasks
{
    [Flags]
    public enum ExportFeature
    {
        None = 0
    }

    public interface IExportTask
    {
        void Execute();

        bool WaitForCompletion(int millisecondsTimeout = -1);

        void Cancel();

        IProgression Progression { get; }

        ExportFeature Features { get; }
    }

    public interface IExportTaskFactory
    {
        bool IsHighestPriorityTask { get; }

        IExportTask Create(IExportSession exportSession);
    }
}
