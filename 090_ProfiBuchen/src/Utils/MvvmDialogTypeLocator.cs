/*
 * Finds a dialog window type for a view model by naming convention, looking only in the view
 * model's own assembly.
 */
using System.ComponentModel;

namespace ProfiBuchen.Utils;

using System;
using MvvmDialogs.DialogTypeLocators;

public class MvvmDialogTypeLocator : IDialogTypeLocator
{
    public Type Locate(INotifyPropertyChanged viewModel)
    {
        Type viewModelType = viewModel.GetType();
        string viewTypeName = viewModelType.FullName;
        if (viewTypeName == null) throw new Exception($"Type {viewModelType} has no full name");

        // The last two characters are cut without checking that they are "VM", so
        // "ProfiBuchen.FooVM" becomes "ProfiBuchen.FooWindow".
        viewTypeName = viewTypeName.Substring(0, viewTypeName.Length - "VM".Length);
        viewTypeName += "Window";
        Type viewType = viewModelType.Assembly.GetType(viewTypeName);
        // A plain Exception is thrown when no type with the built name exists.
        if (viewType == null) throw new Exception($"Unable to find dialog type with name {viewTypeName}");
        return viewType;
    }
}
