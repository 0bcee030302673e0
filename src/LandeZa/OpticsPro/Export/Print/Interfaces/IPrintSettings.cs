/*
 * Bundles the layout, printer, caption and colour settings of a print job into one object that
 * also loads and saves them.
 */
using System.Printing;
using System.Windows;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    using LandeZa.OpticsPro.Export.Print.Interfaces.Models;

    /// <summary>
    /// Defines an instance that holds the print settings.
    /// </summary>
    public interface IPrintSettings : ISettingsBase
    {
        /// <summary>
        /// Gets the layout settings instance.
        /// </summary>
        ILayoutSettings LayoutSettings { get; }

        /// <summary>
        /// Gets the printer settings instance.
        /// </summary>
        IPrinterSettings PrinterSettings { get; }

        /// <summary>
        /// Gets the settings instance related to image metadata.
        /// </summary>
        IMetadataSettings MetadataSettings { get; }

        /// <summary>
        /// Gets the settings instance related to color management.
        /// </summary>
        IColorManagementSettings ColorManagementSettings { get; }
    }
}
