/*
 * Renders one image for printing on request and raises BitmapChanged, passing itself, so a single
 * handler can serve many providers and then call GetBitmap.
 */
using System;
using System.Windows.Media.Imaging;

namespace LandeZa.OpticsPro.Export.Print.Interfaces.BitmapProviders
{
    public interface IPrintBitmapProvider : IDisposable
    {
        event Action<IPrintBitmapProvider> BitmapChanged;
        
        LandeZa.OpticsPro.Interfaces.ImageRotation Rotation { get; }
        
        void RequestProcess(double widthDiu, double heightDiu, int resolutionDpi, Models.IColorManagementSettings colorSettings);

        BitmapSource GetBitmap();
    }
}
