' Adapts an action delegate and an optional predicate into a WPF ICommand. Execute passes its
' parameter to the action, CanExecute asks the predicate, and change notification is handed to the
' CommandManager's requery cycle rather than raised by this class.
Imports System.Windows.Input

Namespace MvvmHelpers
Public Class DelegateCommand
    Implements ICommand

    ' Public Properties
    Public Property CommandAction As Action(Of Object)
    Public Property CanExecuteFunc As Func(Of Boolean)

    ' Public Events
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            ' Handlers are attached to CommandManager.RequerySuggested, so WPF re-queries
            ' CanExecute on its own input events; the RaiseEvent block below is empty and notifies
            ' nobody.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    ' Public Methods - Constructor
    Public Sub New(commandAction As Action(Of Object))
        Me.New(commandAction, Nothing)

        Return

    End Sub
    Public Sub New(commandAction As Action(Of Object), canExecuteFunc As Func(Of Boolean))

        Me.CommandAction = commandAction
        Me.CanExecuteFunc = canExecuteFunc

        Return

    End Sub

    ' Public Methods - Command Methods
    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        ' A Nothing action makes Execute do nothing; CanExecute is not consulted here.
        CommandAction?.Invoke(parameter)

    End Sub
    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' No predicate means always executable; the parameter is ignored.
        Return Me.CanExecuteFunc Is Nothing OrElse Me.CanExecuteFunc.Invoke()

    End Function

End Class
End Namespace
