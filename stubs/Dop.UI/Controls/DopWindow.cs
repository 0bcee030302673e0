// Stand-in for the host's Dop.UI.Controls.DopWindow: the window base class that the plug-in's
// XAML windows derive from (PrintWindow).
using System.Windows;

namespace Dop.UI.Controls
{
    public class DopWindow : Window
    {
    }
}
