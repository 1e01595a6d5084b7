' Changes only the Enter key of a Telerik grid: instead of the default commands, Enter now commits
' the current edit, moves to the next cell and starts editing there. Every other key keeps the
' base provider's commands.
Imports System.Windows
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Public Class CustomKeyboardCommandProvider
    Inherits DefaultKeyboardCommandProvider

    Dim parentGrid As GridViewDataControl

    Sub New(ByVal grid As GridViewDataControl)
        MyBase.New(grid)
        parentGrid = grid
    End Sub

    Public Overrides Function ProvideCommandsForKey(ByVal key As System.Windows.Input.Key) As IEnumerable(Of System.Windows.Input.ICommand)
        ' The base commands are fetched for every key so that keys other than Enter pass through
        ' unchanged.
        Dim list As List(Of System.Windows.Input.ICommand) = MyBase.ProvideCommandsForKey(key).ToList()
        If key = System.Windows.Input.Key.[Enter] Then
            ' Clearing drops the default Enter commands, so only these three are returned, in this
            ' order.
            list.Clear()
            list.Add(RadGridViewCommands.CommitEdit)
            list.Add(RadGridViewCommands.MoveNext)
            list.Add(RadGridViewCommands.BeginEdit)
        End If
        Return list
    End Function

End Class
