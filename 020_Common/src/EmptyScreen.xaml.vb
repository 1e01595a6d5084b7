' Code-behind for a view with no logic of its own.
Imports System.Windows.Controls

Public Class EmptyScreen

End Class
