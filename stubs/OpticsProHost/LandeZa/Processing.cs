// Stand-in for the host's LandeZa.OpticsPro.Interfaces.Processing: the processing queue
// contracts (items with a status and errors, the queue, its priorities and statistics).
//
// ProcessingItemStatus: the plug-in treats {DevelopDone, ExportDone, Discarded} as final in one
// place, {Processed, Failed, Aborted} in another, and reads Processed/Error as the outcome of a
// final status; so here Processed names ExportDone (output file written) and Failed/Error name
// Discarded (the item was dropped after an error). Aborted (removed from the queue) is distinct.
using System;
using System.Collections.Generic;

using LandeZa.OpticsPro.Interfaces.OutputSettings;

namespace LandeZa.OpticsPro.Interfaces.Processing
{
    public enum ProcessingItemStatus
    {
        DevelopDone,
        ExportDone,
        Discarded,
        Aborted,
        Processed = ExportDone,
        Failed = Discarded,
        Error = Discarded
    }

    public enum ProcessingServicePriority
    {
        High
    }

    /// <summary>
    /// What an item is processed from: the image and its correction settings.
    /// </summary>
    public interface IProcessingSource
    {
        string Name { get; }
    }

    public interface IProcessingItem
    {
        event Action<IProcessingItem, ProcessingItemStatus> ProcessingItemStatusChanged;

        IProcessingSource ProcessingSource { get; }

        IEnumerable<IFileOutputSettings> OutputSettings { get; }

        ProcessingItemStatus Status { get; }

        IEnumerable<Exception> Errors { get; }
    }

    /// <summary>
    /// A processing item the queue drives: it is told its new status and errors.
    /// </summary>
    public interface INotifiableProcessingItem : IProcessingItem
    {
    }

    public interface IProcessingService
    {
        void AddItemToQueue(INotifiableProcessingItem item, ProcessingServicePriority priority);

        IEnumerable<T> GetItems<T>() where T : IProcessingItem;

        void RemoveItemsFromQueue(IEnumerable<IProcessingItem> items);
    }

    /// <summary>
    /// Timing statistics of the queue (used for time estimates).
    /// </summary>
    public interface IProcessingServiceStatistics
    {
    }
}
