Imports Telerik.Windows.DragDrop
Imports System.Windows.Controls.Primitives
Imports ProjektAssistent.ViewModels
Imports System.ComponentModel.Composition
Imports ProjektAssistent.Messages
Imports ProjektAssistent.Classes
Imports System.Runtime.InteropServices.Marshal

Namespace Views
	Partial Public Class ProjektPositionCollectionView
		Inherits ViewBase

	End Class

End Namespace
