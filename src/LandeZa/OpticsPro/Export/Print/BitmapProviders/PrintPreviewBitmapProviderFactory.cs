/*
 * Creates a thumbnail-backed PrintPreviewBitmapProvider for each print item, with no shared state
 * between them.
 */
using LandeZa.OpticsPro.Export.Print.Interfaces;
using LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders;

namespace LandeZa.OpticsPro.Export.Print.BitmapProviders
{
    public class PrintPreviewBitmapProviderFactory : IPrintBitmapProviderFactory
    {
        #region IPrintBitmapProviderFactory Implementation

        public IPrintBitmapProvider CreateBitmapProvider(IPrintItem printItem)
        {
            return new PrintPreviewBitmapProvider(printItem);
        }

        #endregion
    }
}
