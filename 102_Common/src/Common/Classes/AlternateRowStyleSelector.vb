' StyleSelector subclass carrying two plain Style properties, RowStyle and AlternateRowStyle,
' which can be set from markup.
Imports System.Windows
Imports System.Windows.Controls

Namespace Common.Classes
Public Class AlternateRowStyleSelector
    Inherits StyleSelector

#Region " CTor "

#End Region ' CTor 

#Region " Properties "

    Public Property AlternateRowStyle As Style

    Public Property RowStyle As Style

#End Region ' Properties

#Region " Private Methods "

#End Region ' Private Methods

End Class
End Namespace
