/*
 * Callback for page size changes; its height parameter comes before width.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.Models
{
    public delegate void PageSizeChangedHandler(bool orientationChanged, double height, double width);
}
