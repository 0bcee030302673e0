// Stand-in for the host's LandeZa.OpticsPro.Interfaces: the photo application's item, selection,
// product, metadata, decorator and settings-upgrader contracts that the plug-in consumes or
// implements. Interfaces only, plus the rotation enum and the selection event arguments.
using System;
using System.Collections.Generic;

using LandeZa.OpticsPro.Interfaces.Metadata;

namespace LandeZa.OpticsPro.Interfaces
{
    /// <summary>
    /// Clockwise quarter turns applied to an image.
    /// </summary>
    public enum ImageRotation
    {
        None = 0,
        Rotate90 = 90,
        Rotate180 = 180,
        Rotate270 = 270
    }

    /// <summary>
    /// The file behind a catalogue item.
    /// </summary>
    public interface IDopItemSource
    {
    }

    /// <summary>
    /// An image of the catalogue as the user sees it.
    /// </summary>
    public interface IDopItem
    {
        /// <summary>
        /// The rotation the user applied.
        /// </summary>
        ImageRotation Rotation { get; }

        /// <summary>
        /// The file; it may also be an IDopMetadataHolder.
        /// </summary>
        IDopItemSource Source { get; }
    }

    public interface IDopMetadataHolder
    {
        IDOPMetadata Metadata { get; }
    }

    /// <summary>
    /// A named list of items (a folder or a project).
    /// </summary>
    public interface IDopList
    {
        string Name { get; }
    }

    public class CurrentListChangedEventArgs : EventArgs
    {
    }

    public interface IDopSelectionManager
    {
        event EventHandler<CurrentListChangedEventArgs> CurrentListChanged;

        IDopList CurrentList { get; }

        /// <summary>
        /// The selected items the current operation supports.
        /// </summary>
        IEnumerable<IDopItem> SelectedSupportedItems { get; }
    }

    public interface IDopProductDescription
    {
        string ProductName { get; }
    }

    /// <summary>
    /// An object wrapping another of the same contract.
    /// </summary>
    public interface IDecorator<out T>
    {
        T Decorated { get; }
    }

    /// <summary>
    /// The correction settings of one image.
    /// </summary>
    public interface ICorrectionSettings
    {
    }

    /// <summary>
    /// A module whose user settings the host upgrades after a version change. The host calls
    /// UpgradeSettings once, at start, when the version differs from the previous run. Every
    /// implementer is exported (InheritedExport), so the host finds them all.
    /// </summary>
    [DxONET.Extensibility.Attributes.ExportModuleType]
    public interface ISettingsUpgrader
    {
        void UpgradeSettings(Version previousVersion, Version currentVersion);
    }
}

namespace LandeZa.OpticsPro.Interfaces.Metadata
{
    /// <summary>
    /// Shot metadata read from the image (EXIF); each value is null when the image lacks it.
    /// </summary>
    public interface IDOPMetadata
    {
        /// <summary>
        /// The EXIF orientation (1-8).
        /// </summary>
        int? Rotation { get; }

        DateTime? ShotDate { get; }

        int? ISO { get; }

        double? FocalLength { get; }

        double? Aperture { get; }

        double? ExposureTime { get; }
    }
}
