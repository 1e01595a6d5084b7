Imports System.Windows.Input
Imports System

''' <summary>
''' Forwards execution to GridPrintAndExport.Export; the command parameter names the export format.
''' </summary>
Public Class ExportCommand : Implements ICommand

    Private ReadOnly model As GridPrintAndExport

    Public Sub New(model As GridPrintAndExport)
        Me.model = model
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        Return True
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        Me.model.Export(parameter)
    End Sub

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
End Class
