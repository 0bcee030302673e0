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
            DialogResult = dialogResult;
        }

        public bool? DialogResult { get; private set; }
    }

    /// <summary>
    /// Asks the window to show a message box; the window passes the answer to ProcessCallback.
    /// </summary>
    public class LandeZaDialogMessage
    {
        private readonly Action<LandeZaMessageBoxResult> callback;

        public LandeZaDialogMessage(string content, Action<LandeZaMessageBoxResult> callback)
        {
            Content = content;
            this.callback = callback;
            Button = MessageBoxButton.OK;
            Icon = MessageBoxImage.None;
        }

        public string Content { get; private set; }

        public MessageBoxButton Button { get; set; }

        public MessageBoxImage Icon { get; set; }

        public void ProcessCallback(LandeZaMessageBoxResult result)
        {
            if (callback != null)
            {
                callback(result);
            }
        }
    }

    /// <summary>
    /// A LandeZaDialogMessage whose callback takes the WPF MessageBoxResult.
    /// </summary>
    public class DialogMessage : LandeZaDialogMessage
    {
        public DialogMessage(string content, Action<MessageBoxResult> callback)
            : base(content, callback == null ? (Action<LandeZaMessageBoxResult>)null : r => callback(ToMessageBoxResult(r)))
        {
        }

        private static MessageBoxResult ToMessageBoxResult(LandeZaMessageBoxResult result)
        {
            switch (result)
            {
                case LandeZaMessageBoxResult.OK: return MessageBoxResult.OK;
                case LandeZaMessageBoxResult.Cancel: return MessageBoxResult.Cancel;
                case LandeZaMessageBoxResult.Yes: return MessageBoxResult.Yes;
                case LandeZaMessageBoxResult.No: return MessageBoxResult.No;
                default: return MessageBoxResult.None;
            }
        }
    }
}
