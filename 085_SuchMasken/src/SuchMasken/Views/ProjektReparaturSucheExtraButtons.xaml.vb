' On load, copies this control's input bindings onto the window that hosts it, so its shortcuts
' work wherever focus is in that window. Any failure is shown through the dialog service.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB.Interfaces
Imports SuchMasken.Classes

Namespace SuchMasken.Views

    Public Class ProjektReparaturSucheExtraButtons
        Inherits UserControl

        Private Sub Evt_ProjektReparaturSucheExtraButtons_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
            Try
                ' Outside a window this is Nothing, and the first Add throws into the catch.
                Dim objParent = Windows.Window.GetWindow(Me)
                For Each objBinding In Me.InputBindings
                    objParent.InputBindings.Add(CType(objBinding, InputBinding))
                Next
            Catch ex As Exception
                CType(DialogService.Instance, IDialogServiceBase).ShowErr(ex)
            End Try
        End Sub

        Public Sub New()
            InitializeComponent()
        End Sub
    End Class

End Namespace
