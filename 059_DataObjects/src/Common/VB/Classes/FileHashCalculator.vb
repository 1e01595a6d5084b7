' Computes an MD5 digest over a file's whole contents, read through a read-only stream, and
' returns it as 32 uppercase hex characters without dashes.
Imports System.IO
Imports System.Security.Cryptography

Namespace Common.VB.Classes
Public Class FileHashCalculator
    Public Shared Function CalculateFileHash(filePath As String) As String
      Using md5 As MD5 = MD5.Create()
        Using stream As FileStream = File.OpenRead(filePath)
          Dim hashBytes As Byte() = md5.ComputeHash(stream)
          Return BitConverter.ToString(hashBytes).Replace("-", "")
        End Using
      End Using
    End Function
End Class
End Namespace
