// Stand-in for the host's Dop.UI.DialogBox.LandeZaMessageBox: the application's message box,
// shown here through the plain WPF MessageBox with the host's own button/image/result enums.
using System.Windows;

namespace Dop.UI.DialogBox
{
    public enum LandeZaMessageBoxButton
    {
        OK,
        OKCancel,
        YesNoCancel,
        YesNo
    }

    public enum LandeZaMessageBoxImage
    {
        None,
        Error,
        Question,
        Warning,
        Information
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
        public static LandeZaMessageBoxResult Show(string messageBoxText, string caption, LandeZaMessageBoxButton button, LandeZaMessageBoxImage icon)
        {
            return Show(null, messageBoxText, caption, button, icon);
        }

        public static LandeZaMessageBoxResult Show(Window owner, string messageBoxText, string caption, LandeZaMessageBoxButton button, LandeZaMessageBoxImage icon)
        {
            if (owner == null && Application.Current != null)
            {
                owner = Application.Current.MainWindow;
            }

            var wpfButton = ToWpf(button);
            var wpfImage = ToWpf(icon);
            var result = owner != null
                ? MessageBox.Show(owner, messageBoxText, caption, wpfButton, wpfImage)
                : MessageBox.Show(messageBoxText, caption, wpfButton, wpfImage);
            return FromWpf(result);
        }

        private static MessageBoxButton ToWpf(LandeZaMessageBoxButton button)
        {
            switch (button)
            {
                case LandeZaMessageBoxButton.OKCancel: return MessageBoxButton.OKCancel;
                case LandeZaMessageBoxButton.YesNoCancel: return MessageBoxButton.YesNoCancel;
                case LandeZaMessageBoxButton.YesNo: return MessageBoxButton.YesNo;
                default: return MessageBoxButton.OK;
            }
        }

        private static MessageBoxImage ToWpf(LandeZaMessageBoxImage image)
        {
            switch (image)
            {
                case LandeZaMessageBoxImage.Error: return MessageBoxImage.Error;
                case LandeZaMessageBoxImage.Question: return MessageBoxImage.Question;
                case LandeZaMessageBoxImage.Warning: return MessageBoxImage.Warning;
                case LandeZaMessageBoxImage.Information: return MessageBoxImage.Information;
                default: return MessageBoxImage.None;
            }
        }

        private static LandeZaMessageBoxResult FromWpf(MessageBoxResult result)
        {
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
