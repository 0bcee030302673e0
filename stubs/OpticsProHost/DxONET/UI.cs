// Stand-in for the host's DxONET.UI helpers: RotationHelper (quarter-turn arithmetic on
// ImageRotation) and LandeZaMessageBox (the application's message box).
using System.Windows;

using LandeZa.OpticsPro.Interfaces;

namespace DxONET.UI
{
    public class RotationHelper : SingletonProviderBase<RotationHelper>
    {
        public ImageRotation RotateCounterClockwise(ImageRotation rotation)
        {
            return default(ImageRotation);
        }

        public ImageRotation ComputeDisplayRotation(ImageRotation userRotation, ImageRotation sourceRotation)
        {
            return default(ImageRotation);
        }
    }

    public enum LandeZaMessageBoxResult
    {
    }

    public static class LandeZaMessageBox
    {
        public static LandeZaMessageBoxResult Show(Window owner, string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            return default(LandeZaMessageBoxResult);
        }
    }
}
