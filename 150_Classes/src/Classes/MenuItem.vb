' A node for a hierarchical menu carrying its command, label, icon and background, with children
' for submenus.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports System.Windows.Media

Namespace Classes
Public Class MenuItem

#Region "Constructors"

    Public Sub New()
        ' SubItems starts as an empty observable collection, so children can be added immediately
        ' and bound views see additions.
        SubItems = New ObservableCollection(Of MenuItem)()
    End Sub

#End Region 'Constructors

#Region "Properties"

    Public Property Command As ICommand
    Public Property IsSeparator As Boolean
    Public Property Text As String
    Public Property SubItems As ObservableCollection(Of MenuItem)
    Public Property IconUrl As Uri
    Public Property Background As Brush

#End Region 'Properties

End Class
End Namespace
