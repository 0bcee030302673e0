/*
 * Creates the bitmap provider that renders a given print item.
 */
namespace LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders
{
    public interface IPrintBitmapProviderFactory
    {
        IPrintBitmapProvider CreateBitmapProvider(IPrintItem printItem);
    }
}
