' Provides two checks. CheckUrlFileExists accepts strings that begin with 'http' or 'file:' in any
' case and parse as a Uri, without contacting the target. FileExists reports whether a local file
' exists at the given path.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.IO
Imports Common.VB.Interfaces


Namespace Classes

Public Module modFileExists

    Public Function CheckUrlFileExists(ByVal url As String) As Boolean
        If url.StartsWith("http", StringComparison.InvariantCultureIgnoreCase) OrElse url.StartsWith("file:", StringComparison.InvariantCultureIgnoreCase) Then
            Try
                ' check whether the URI is valid
                Dim uri As New Uri(url)
            Catch ex As Exception
                Return False
            End Try
            Return True
        Else
            Return False
        End If
    End Function

    Public Function FileExists(_fileFullPath As String) As Boolean
        If FileIO.FileSystem.FileExists(_fileFullPath) = False Then
            Return False
        End If
        Return True
    End Function

End Module

End Namespace
