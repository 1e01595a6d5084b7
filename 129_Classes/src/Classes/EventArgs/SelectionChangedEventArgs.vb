' Carries an item and its new selected state to event handlers. Both are set once in the
' constructor and cannot change afterwards.
Namespace Classes.EventArgs
    ''' <summary>An item that was selected or deselected.</summary>
    Public Class SelectionChangedEventArgs(Of T)
        Inherits System.EventArgs

        Public ReadOnly Property Item As T
        Public ReadOnly Property Selected As Boolean

        Public Sub New(pItem As T, pbolSelected As Boolean)
            Item = pItem
            Selected = pbolSelected
        End Sub
    End Class
End Namespace
