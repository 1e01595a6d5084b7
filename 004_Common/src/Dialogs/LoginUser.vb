' Holds a login user's ID, name and password as strings; the constructor and Clear set all three
' to "", and Copy takes the values from another instance.
Namespace Dialogs
Public Class LoginUser
    Property ID As String
    Property Name As String
    Property Password As String
    Sub New()
        Me.Clear()
    End Sub
    Sub Clear()
        Me.ID = ""
        Me.Name = ""
        Me.Password = ""
    End Sub
    Sub Copy(pSource As LoginUser)
        _ID = pSource.ID
        _Name = pSource._Name
        _Password = pSource._Password
    End Sub

End Class
End Namespace
