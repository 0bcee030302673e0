// Stand-in for the host's Dop.UI.DialogBox.LandeZaMessageBox: the application's message box with
// its own button/image/result enums.
namespace Dop.UI.DialogBox
{
    public enum LandeZaMessageBoxButton
    {
        OK
    }

    public enum LandeZaMessageBoxImage
    {
        Information
    }

    public enum LandeZaMessageBoxResult
    {
    }

    public static class LandeZaMessageBox
    {
        public static LandeZaMessageBoxResult Show(string messageBoxText, string caption, LandeZaMessageBoxButton button, LandeZaMessageBoxImage icon)
        {
            return default(LandeZaMessageBoxResult);
        }
    }
}
