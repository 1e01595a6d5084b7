' Forwards command execution, for example from a bound button, to GridPrintAndExport.Print,
' passing the command parameter on as the grid.
Imports System.Windows.Input
Imports System

Public Class PrintCommand : Implements ICommand

    Private ReadOnly model As GridPrintAndExport

    Public Sub New(model As GridPrintAndExport)
        Me.model = model
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' The command is always enabled, and neither CanExecuteChanged event is raised here.
        Return True
    End Function

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        Me.model.Print(parameter)
    End Sub

    Public Event CanExecuteChanged As EventHandler

    Private Event CanExecuteChanged1 As EventHandler Implements ICommand.CanExecuteChanged
End Class
