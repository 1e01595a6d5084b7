Namespace Classes

  Public Class CodexDbType

    Public Const VelvelorGlobal As String = "VelvelorGlobal"
    Public Const VelvelorFirma As String = "VelvelorFirma"
    Public Const DMS As String = "DMS"

    ''' <summary>
    ''' Maps a database name to a script-set name, using only the part after the first dot. For
    ''' example, "abc.Velvelor01" gives VelvelorFirma. A blank or unknown name gives "".
    ''' </summary>
    Public Shared Function FromDbName(dbName As String) As String
      Dim result As String

      If String.IsNullOrWhiteSpace(dbName) Then
        Return ""
      End If

      '--- Der Firmennamen ist nach dem Punkt ----------------------------------------------------
      If dbName.Contains(".") Then
        dbName = dbName.Substring(dbName.IndexOf("."c) + 1)
      End If

      ' The exact match must come before the prefix test, because "Velvelor" also passes that test.
      If String.Equals(dbName, "Velvelor", StringComparison.OrdinalIgnoreCase) Then
        result = VelvelorGlobal
      ElseIf dbName.IndexOf("Velvelor", StringComparison.OrdinalIgnoreCase) = 0 Then
        result = VelvelorFirma
      ElseIf String.Equals(dbName, "Dokumentenmanagement", StringComparison.OrdinalIgnoreCase) Then
        result = DMS
      Else
        result = ""
      End If

      Return result
    End Function

  End Class

End Namespace
