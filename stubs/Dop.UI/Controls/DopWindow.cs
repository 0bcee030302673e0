// Stand-in for the host's Dop.UI.Controls.DopWindow: the window base class that the plug-in's
// XAML windows derive from (PrintWindow). A plain WPF Window in the host's look is enough here.
using System.Windows;

namespace Dop.UI.Controls
{
    public class DopWindow : Window
    {
        public DopWindow()
        {
            ShowInTaskbar = false;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }
    }
}
