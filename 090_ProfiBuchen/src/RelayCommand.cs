/*
 * Adapts delegates to WPF's ICommand: Execute calls the given action, CanExecute calls the
 * optional predicate or returns true when none is given, and CanExecuteChanged subscribes to
 * CommandManager.RequerySuggested, so WPF re-queries the command on its own triggers.
 */
using System;
using System.Windows.Input;

namespace ProfiBuchen
{
    public class RelayCommand : ICommand
    {
        private Action<object> execute;
        private Func<object, bool> canExecute;

        public event EventHandler CanExecuteChanged
        {
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public RelayCommand(Action<object> execute, Func<object, bool> canExecute = null)
        {
            this.execute = execute;
            this.canExecute = canExecute;
        }

        public bool CanExecute(object parameter)
        {
            return this.canExecute == null || this.canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            this.execute(parameter);
        }
    }
}
