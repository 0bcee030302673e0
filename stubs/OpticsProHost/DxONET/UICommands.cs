// Stand-in for the host's DxONET.UI.Commands: BaseCommand (a routed command with its key
// gesture, bound to the overridable Executed/CanExecute handlers) and RelayCommand (an ICommand
// over two delegates).
using System;
using System.Windows.Input;

namespace DxONET.UI.Commands
{
    public abstract class BaseCommand
    {
        protected BaseCommand(Key key, ModifierKeys modifiers)
        {
        }

        protected virtual void ExecutedRoutedEvent(object sender, ExecutedRoutedEventArgs e)
        {
        }

        protected virtual void CanExecuteRoutedEvent(object sender, CanExecuteRoutedEventArgs e)
        {
        }
    }

    public class RelayCommand : ICommand
    {
        public RelayCommand(Action<object> execute, Predicate<object> canExecute = null)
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
