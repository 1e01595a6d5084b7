namespace ERechnungExport.Utils
{
    using System;
    using System.ComponentModel;
    using MvvmDialogs.DialogTypeLocators;

    /// <summary>
    /// Type locator for the dialogs. The dialog window needs to have a “Window” suffix instead of the view model's “VM” suffix.
    /// </summary>
    /// <see href="https://github.com/FantasticFiasco/mvvm-dialogs"/>
    /// <seealso cref="MvvmDialogs.DialogTypeLocators.IDialogTypeLocator" />
    public class MvvmDialogTypeLocator : IDialogTypeLocator
    {
        /// <summary>
        /// Returns the type to use for the dialog associated with the given view model
        /// </summary>
        /// <param name="viewModel">The view model for which to get the corresponding
        /// dialog type</param>
        /// <returns>The type of the dialog associated to the view model</returns>
        public Type Locate(INotifyPropertyChanged viewModel)
        {
            // Get view model type
            Type viewModelType = viewModel.GetType();

            // Resolve the name of the viwe type
            string viewTypeName = viewModelType.FullName ?? throw new Exception($"Type {viewModelType} has no full name");
            // Removes the last two characters without checking for a "VM" suffix, so a view model
            // named "MainVM" resolves to "MainWindow", but any other name is cut short as well.
            viewTypeName = viewTypeName.Substring(0, viewTypeName.Length - "VM".Length);
            // The window must be in the view model's assembly and namespace, because
            // Assembly.GetType looks up only the full name built here.
            viewTypeName += "Window";

            // Find the view type in the view model assembly.
            Type viewType = viewModelType.Assembly.GetType(viewTypeName);

            // Throw if we couldn't resolve the view
            if (viewType == null)
            {
                // A failed lookup throws instead of returning null, so a missing window class
                // shows up when the dialog is first opened.
                throw new Exception("Unable to find dialog type with name " + viewTypeName);
            }
            else
            {
                return viewType;
            }
        }
    }
}
