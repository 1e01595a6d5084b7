''' <summary>
''' Pairs an old name with a new name as two read-write string properties; setters store values
''' unchecked, and both start as Nothing.
''' </summary>
Class DirectoryRename
    Dim _OldName As String
    Public Property OldName() As String
        Get
            Return _OldName
        End Get
        Set(ByVal value As String)
            _OldName = value
        End Set
    End Property

    Dim _NewName As String
    Public Property NewName() As String
        Get
            Return _NewName
        End Get
        Set(ByVal value As String)
            _NewName = value
        End Set
    End Property

End Class
