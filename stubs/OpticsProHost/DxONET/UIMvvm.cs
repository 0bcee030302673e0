// Stand-in for the host's DxONET.UI.Mvvm messages, sent through MvvmLight's Messenger from view
// models to their window: close the window with a dialog result, show a message box and hand
// its answer back.
using System;
using System.Windows;

namespace DxONET.UI.Mvvm
{
    public class CloseWindowMessage
    {
        public CloseWindowMessage(bool? dialogResult)
        {
        }

        public bool? DialogResult { get; private set; }
    }

    /// <summary>
    /// Asks the window to show a message box; the window passes the answer to ProcessCallback.
    /// </summary>
    public class LandeZaDialogMessage
    {
        public LandeZaDialogMessage(string content, Action<LandeZaMessageBoxResult> callback)
        {
        }

        public string Content { get; private set; }

        public MessageBoxButton Button { get; set; }

        public MessageBoxImage Icon { get; set; }

        public void ProcessCallback(LandeZaMessageBoxResult result)
        {
        }
    }

    /// <summary>
    /// A LandeZaDialogMessage whose callback takes the WPF MessageBoxResult.
    /// </summary>
    public class DialogMessage : LandeZaDialogMessage
    {
        public DialogMessage(string content, Action<MessageBoxResult> callback)
            : base(content, null)
        {
        }
    }
}
