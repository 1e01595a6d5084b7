// Stand-in for the commercial Telerik UI for WPF library (assembly Telerik.Windows.Controls): plain WPF/.NET code, called members only.
using System;
using System.Windows.Input;

namespace Telerik.Windows.Controls
{
    /// <summary>ICommand that runs a delegate (optionally guarded by a can-execute delegate).</summary>
    public class DelegateCommand : ICommand
    {
        private readonly Action<object> _execute;
        private readonly Predicate<object> _canExecute;

        public DelegateCommand(Action<object> execute) : this(execute, null) { }

        public DelegateCommand(Action<object> execute, Predicate<object> canExecute)
        {
            _execute = execute ?? throw new ArgumentNullException(nameof(execute));
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter) => _canExecute == null || _canExecute(parameter);

        public void Execute(object parameter) => _execute(parameter);

        public void InvalidateCanExecute() => CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }
}

namespace Telerik.Windows.Controls
{
    /// <summary>Commands of a dialog window (RadWindow answers them: Confirm = OK, Cancel = close without result).</summary>
    public static class WindowCommands
    {
        public static readonly System.Windows.Input.RoutedUICommand Confirm = new System.Windows.Input.RoutedUICommand("Confirm", "Confirm", typeof(WindowCommands));
        public static readonly System.Windows.Input.RoutedUICommand Cancel = new System.Windows.Input.RoutedUICommand("Cancel", "Cancel", typeof(WindowCommands));
        public static readonly System.Windows.Input.RoutedUICommand Close = new System.Windows.Input.RoutedUICommand("Close", "Close", typeof(WindowCommands));
    }
}

namespace Telerik.Windows.Controls
{
    /// <summary>Base of view models: raises PropertyChanged.</summary>
    public abstract class ViewModelBase : System.ComponentModel.INotifyPropertyChanged, System.IDisposable
    {
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
            => PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));

        protected void RaisePropertyChanged([System.Runtime.CompilerServices.CallerMemberName] string propertyName = null)
            => OnPropertyChanged(propertyName);

        protected void OnPropertyChanged<T>(System.Linq.Expressions.Expression<System.Func<T>> property)
            => OnPropertyChanged(((System.Linq.Expressions.MemberExpression)property.Body).Member.Name);

        public void Dispose() { Dispose(true); System.GC.SuppressFinalize(this); }
        protected virtual void Dispose(bool disposing) { }
    }
}
