// Stand-in for the host's Dop.Mvvm: RelayCommand (an ICommand over two delegates) and the dialog
// messages (show a message box, close the window) view models send to their view through
// MvvmLight's Messenger.
using System;
using System.Windows;
using System.Windows.Input;

namespace Dop.Mvvm.Commands
{
    public class RelayCommand : ICommand
    {
        private readonly Action<object> execute;
        private readonly Func<object, bool> canExecute;

        public RelayCommand(Action<object> execute, Func<object, bool> canExecute = null)
        {
            if (execute == null)
            {
                throw new ArgumentNullException("execute");
            }

            this.execute = execute;
            this.canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return canExecute == null || canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            execute(parameter);
        }

        public void RaiseCanExecuteChanged()
        {
            CommandManager.InvalidateRequerySuggested();
        }
    }
}

namespace Dop.Mvvm.DialogBox
{
    /// <summary>
    /// Asks the view to show a message box; the view passes the answer to ProcessCallback.
    /// </summary>
    public class DialogMessage
    {
        private readonly Action<MessageBoxResult> callback;

        public DialogMessage(string content, Action<MessageBoxResult> callback)
        {
            Content = content;
            this.callback = callback;
            Button = MessageBoxButton.OK;
            Icon = MessageBoxImage.None;
        }

        public string Content { get; private set; }

        public string Caption { get; set; }

        public MessageBoxButton Button { get; set; }

        public MessageBoxImage Icon { get; set; }

        public void ProcessCallback(MessageBoxResult result)
        {
            if (callback != null)
            {
                callback(result);
            }
        }

        public override string ToString()
        {
            return Content ?? string.Empty;
        }
    }

    public class CloseWindowMessage
    {
        public CloseWindowMessage(bool? dialogResult)
        {
            DialogResult = dialogResult;
        }

        public bool? DialogResult { get; private set; }
    }
}
