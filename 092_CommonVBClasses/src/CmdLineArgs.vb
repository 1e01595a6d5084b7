''' <summary>
''' Holds the values read from the command line: database provider, connection details, FirmenNr and
''' whether to wait for a keystroke before exit.
''' </summary>
Public Class CmdLineArgs
    Enum EnumDbProvider
        None = 0
        Sql = 1
        Jet = 2
    End Enum
    Public Property DbProvider As EnumDbProvider
    Public Property DbServerName As String
    Public Property DbPassword As String
    Public Property DbUserName As String
    Public Property DbPath As String
    Public Property WaitForUserKeyStroke As Boolean
    Public Property FirmenNr As Integer
End Class
