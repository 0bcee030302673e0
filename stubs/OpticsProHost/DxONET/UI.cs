// Stand-in for the host's DxONET.UI helpers: RotationHelper (quarter-turn arithmetic on
// ImageRotation) and LandeZaMessageBox (the application's message box, shown here through the
// plain WPF MessageBox).
using System.Windows;

using LandeZa.OpticsPro.Interfaces;

namespace DxONET.UI
{
    public class RotationHelper : SingletonProviderBase<RotationHelper>
    {
        public ImageRotation RotateCounterClockwise(ImageRotation rotation)
        {
            return FromQuarterTurns(ToQuarterTurns(rotation) + 3);
        }

        /// <summary>
        /// The rotation to display: the source's own rotation (e.g. from EXIF) followed by the
        /// rotation the user applied.
        /// </summary>
        public ImageRotation ComputeDisplayRotation(ImageRotation userRotation, ImageRotation sourceRotation)
        {
            return FromQuarterTurns(ToQuarterTurns(sourceRotation) + ToQuarterTurns(userRotation));
        }

        private static int ToQuarterTurns(ImageRotation rotation)
        {
            switch (rotation)
            {
                case ImageRotation.Rotate90: return 1;
                case ImageRotation.Rotate180: return 2;
                case ImageRotation.Rotate270: return 3;
                default: return 0;
            }
        }

        private static ImageRotation FromQuarterTurns(int quarterTurns)
        {
            switch (quarterTurns % 4)
            {
                case 1: return ImageRotation.Rotate90;
                case 2: return ImageRotation.Rotate180;
                case 3: return ImageRotation.Rotate270;
                default: return ImageRotation.None;
            }
        }
    }

    public enum LandeZaMessageBoxResult
    {
        None,
        OK,
        Cancel,
        Yes,
        No
    }

    public static class LandeZaMessageBox
    {
        public static LandeZaMessageBoxResult Show(Window owner, string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            var result = owner != null
                ? MessageBox.Show(owner, messageBoxText, caption, button, icon)
                : MessageBox.Show(messageBoxText, caption, button, icon);
            switch (result)
            {
                case MessageBoxResult.OK: return LandeZaMessageBoxResult.OK;
                case MessageBoxResult.Cancel: return LandeZaMessageBoxResult.Cancel;
                case MessageBoxResult.Yes: return LandeZaMessageBoxResult.Yes;
                case MessageBoxResult.No: return LandeZaMessageBoxResult.No;
                default: return LandeZaMessageBoxResult.None;
            }
        }
    }
}
