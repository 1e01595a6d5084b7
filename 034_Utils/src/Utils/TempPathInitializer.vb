' Empties the given folder by deleting it recursively, ignoring failures, then creates it again if
' it is gone.
Imports System.IO

Namespace Utils
Public Class TempPathInitializer

    Public Shared Sub InitTempPath(tempPath As String)
        Try
            If Directory.Exists(tempPath) Then Directory.Delete(tempPath, True)
        Catch ex As Exception
        End Try
        If Directory.Exists(tempPath) = False Then Directory.CreateDirectory(tempPath)
    End Sub

End Class
End Namespace
