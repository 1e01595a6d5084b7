Imports System.Windows.Controls

Namespace Views
''' <summary>
''' Interaktionslogik für WLGruppeEditView.xaml
''' </summary>
Public Class WLGruppeEditView: Inherits ViewBase
''' <summary>
''' Loads the fields bound to Gruppe and Bez; focus handling comes from ViewBase.
''' </summary>
Public Sub New()
  InitializeComponent()

End Sub
End Class
End Namespace
