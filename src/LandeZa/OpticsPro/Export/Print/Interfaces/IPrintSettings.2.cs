/*
 * Bundles the layout, printer, caption and colour settings of a print job into one object that
 * also loads and saves them.
 */
using System.Printing;
using System.Windows;

namespace LandeZa.OpticsPro.Export.Print.Interfaces
{
    public interface IPrintSettings : Models.ISettingsBase
    {
        Models.ILayoutSettings LayoutSettings { get; }

        Models.IPrinterSettings PrinterSettings { get; }

        Models.IMetadataSettings MetadataSettings { get; }

        Models.IColorManagementSettings ColorManagementSettings { get; }
    }
}
