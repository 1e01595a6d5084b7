using Dokumentenmanagement.UI;
using Dokumentenmanagement.UI.TaskControls;
using MvvmDialogs;
using MvvmDialogs.DialogTypeLocators;
using MvvmDialogs.FrameworkDialogs;
using Ookii.Dialogs.Wpf;
using System;
using System.ComponentModel;
using System.Windows;

namespace Dokumentenmanagement.Utils
{
	public class MvvmDialogService
	{
		private static IDialogService _instance;
		public static IDialogService Instance
		{
			get
			{
				if (_instance == null)
				{
					_instance = new DialogService(null, new MvvmDialogTypeLocator(), null);
				}
				return _instance;
			}
			set
			{
				_instance = value;
			}
		}
	}

	public class MvvmDialogTypeLocator : IDialogTypeLocator
	{
		public Type Locate(INotifyPropertyChanged viewModel)
		{
			//Get the View type by convention
			Type viewModelType = viewModel.GetType();
			string viewModelTypeName = viewModelType.FullName;
			if (viewModelTypeName == null)
			{
				throw new System.Exception(string.Format("Type {0} has no full name", viewModelType));
			}

			string viewName = viewModelTypeName.Substring(0, viewModelTypeName.Length - "VM".Length);
			viewName = viewName.Replace(".Viewmodels.", ".Views.");
			viewName += "Wnd";
			Type viewType = viewModelType.Assembly.GetType(viewName);

			if (viewType == null)
			{
				throw new System.Exception("Unable to find dialog type with name " + viewName);
			}

			return viewType;
		}
	}
}
