// Stand-in for the host's DxONET.UI.Commands: BaseCommand (a routed command with its key
// gesture, bound to the overridable Executed/CanExecute handlers; the host adds Binding and
// KeyBinding to its main window) and RelayCommand (an ICommand over two delegates).
using System;
using System.Windows.Input;

namespace DxONET.UI.Commands
{
    public abstract class BaseCommand
    {
        protected BaseCommand(Key key, ModifierKeys modifiers)
        {
            Gesture = new KeyGesture(key, modifiers);
            Command = new RoutedCommand(GetType().Name, GetType(), new InputGestureCollection { Gesture });
            Binding = new CommandBinding(Command, ExecutedRoutedEvent, CanExecuteRoutedEvent);
            KeyBinding = new KeyBinding(Command, Gesture);
        }

        public KeyGesture Gesture { get; private set; }

        public RoutedCommand Command { get; private set; }

        public CommandBinding Binding { get; private set; }

        public KeyBinding KeyBinding { get; private set; }

        protected virtual void ExecutedRoutedEvent(object sender, ExecutedRoutedEventArgs e)
        {
        }

        protected virtual void CanExecuteRoutedEvent(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }
    }

    public class RelayCommand : ICommand
    {
        private readonly Action<object> execute;
        private readonly Predicate<object> canExecute;

        public RelayCommand(Action<object> execute, Predicate<object> canExecute = null)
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
    }
}
