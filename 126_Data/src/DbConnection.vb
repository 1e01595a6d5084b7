''' <summary>
''' Holds a server name, user name and password as plain settable properties.
''' </summary>
Public Class DbConnection
    Property ServerName As String
    Property UserName As String
    Property Password As String
End Class
