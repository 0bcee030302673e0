using System;

using Dop.Export.Interfaces.ExportItem;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;
using LandeZa.OpticsPro.Interfaces;
using LandeZa.OpticsPro.Interfaces.Metadata;
using LandeZa.OpticsPro.Interfaces.OutputSettings;
using LandeZa.OpticsPro.Interfaces.Processing;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    /// <summary>
    /// An export item that can produce processing items for print rendering and exposes the shot
    /// metadata and rotations used in layouts.
    /// </summary>
    public interface IPrintItem : IExportItem
    {
        #region Events

        /// <summary>
        /// Occurs when the processing item in relation to this instance status changed
        /// </summary>
        event Action<IPrintItem> ProcessingItemStatusChanged;
        #endregion

        #region Properties

        /// <summary>
        /// Gets processing item
        /// </summary>
        INotifiableProcessingItem ProcessingItem { get; }

        /// <summary>
        /// Gets or sets source rotation
        /// </summary>
        ImageRotation SourceRotation { get; }

        /// <summary>
        /// Gets or sets user rotation
        /// </summary>
        ImageRotation UserRotation { get; }

        /// <summary>
        /// Each metadata value is null when the image does not provide it.
        /// </summary>
        DateTime? ShotDate { get; }
        int? ISO { get; }
        double? FocalLength { get; }
        double? Aperture { get; }
        double? ExposureTime { get; }

        IDOPMetadata Metadata { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Creates a processing item according to an output settings
        /// </summary>
        /// <param name="outputSettings">Settings used for processing item creation</param>
        /// <returns>Processing item</returns>
        INotifiableProcessingItem CreateProcessingItem(IFileOutputSettings outputSettings);
        #endregion
    }
}
