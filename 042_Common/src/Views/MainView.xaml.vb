' Code-behind for the main view; clicking the exit image runs the view model's exit command.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ViewModels

Namespace Views
Partial Public Class MainView
    Inherits UserControl

    Public ReadOnly Property VM As MainViewModel
        Get
            ' Requires DataContext to hold a MainViewModel; otherwise the cast fails.
            Return CType(DataContext, MainViewModel)
        End Get
    End Property

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub Evt_imgExitApp_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles imgExitApp.MouseLeftButtonDown
        VM.ExitAppCommand.Execute(Nothing)
    End Sub
End Class
End Namespace
