/*
 * Wraps an action and a predicate as a WPF ICommand; Execute and CanExecute call them and ignore
 * the command parameter.
 */
using System;
using System.Windows.Input;

namespace Dokumentenmanagement.Utils
{
    class Command : ICommand
    {
        private Action _action;
        private Func<bool> _canExecute;

        public Command(Action action, Func<bool> canExecute)
        {
            _action = action;
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged
        {
            // Handlers go to CommandManager.RequerySuggested, so WPF re-checks CanExecute whenever
            // it requeries.
            add { CommandManager.RequerySuggested += value; }
            remove { CommandManager.RequerySuggested -= value; }
        }

        public bool CanExecute(object parameter)
        {
            return _canExecute();
        }

        public void Execute(object parameter)
        {
            _action();
        }
    }
}
