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
        public RelayCommand(Action<object> execute, Func<object, bool> canExecute = null)
        {
        }

        public event EventHandler CanExecuteChanged
        {
            add { }
            remove { }
        }

        public bool CanExecute(object parameter)
        {
            return false;
        }

        public void Execute(object parameter)
        {
        }
    }
}

namespace Dop.Mvvm.DialogBox
{
    public class DialogMessage
    {
        public DialogMessage(string content, Action<MessageBoxResult> callback)
        {
        }

        public MessageBoxButton Button { get; set; }

        public MessageBoxImage Icon { get; set; }
    }

    public class CloseWindowMessage
    {
        public CloseWindowMessage(bool? dialogResult)
        {
        }
    }
}
