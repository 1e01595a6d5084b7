// Stand-in for the MvvmDialogs library (not the original): what 006 Dokumentenmanagement calls. A view model opens the
// window that its IDialogTypeLocator names, owned by the window that shows the owner view model.
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using MvvmDialogs.DialogTypeLocators;
using MvvmDialogs.FrameworkDialogs;

namespace MvvmDialogs
{
    public interface IModalDialogViewModel : INotifyPropertyChanged
    {
        bool? DialogResult { get; }
    }

    public interface IDialogService
    {
        bool? ShowDialog(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel);
        bool Activate(INotifyPropertyChanged viewModel);
    }

    public class DialogService : IDialogService
    {
        readonly IDialogTypeLocator _dialogTypeLocator;

        public DialogService(IFrameworkDialogFactory frameworkDialogFactory = null, IDialogTypeLocator dialogTypeLocator = null, Func<Type, Window> windowFactory = null)
        {
            _dialogTypeLocator = dialogTypeLocator ?? throw new ArgumentNullException(nameof(dialogTypeLocator));
        }

        static Window WindowOf(INotifyPropertyChanged viewModel) =>
            Application.Current?.Windows.OfType<Window>().FirstOrDefault(w => ReferenceEquals(w.DataContext, viewModel));

        public bool? ShowDialog(INotifyPropertyChanged ownerViewModel, IModalDialogViewModel viewModel)
        {
            var window = (Window)Activator.CreateInstance(_dialogTypeLocator.Locate(viewModel));
            window.DataContext = viewModel;
            window.Owner = WindowOf(ownerViewModel);
            // a DialogResult set by the view model closes the window with it
            viewModel.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == nameof(IModalDialogViewModel.DialogResult) && viewModel.DialogResult != null && window.IsVisible)
                    window.DialogResult = viewModel.DialogResult;
            };
            window.ShowDialog();
            return viewModel.DialogResult;
        }

        public bool Activate(INotifyPropertyChanged viewModel) => WindowOf(viewModel)?.Activate() ?? false;
    }
}

namespace MvvmDialogs.DialogTypeLocators
{
    public interface IDialogTypeLocator
    {
        Type Locate(INotifyPropertyChanged viewModel);
    }
}

namespace MvvmDialogs.FrameworkDialogs
{
    /// <summary>Creates the framework dialogs (open/save/folder); 006 passes none.</summary>
    public interface IFrameworkDialogFactory { }
}
