' Deletes, reads and writes registry keys and values in a chosen hive through an explicit 32-bit
' or 64-bit registry view, so the caller picks the view regardless of the process bitness. Each
' public 32/64 pair only fixes the RegistryView and forwards to one private worker. The worker
' opens the base key, works on the subkey and releases both through Using blocks. A flag decides
' whether failures are rethrown or swallowed; when swallowed, reads return Nothing and deletes or
' writes simply have no effect.
Imports Microsoft.Win32

Namespace Common.VB.Classes
Public Class RegistryHelper

    ''' <summary>
    ''' Unlike the value methods, the throw flag here has no default and must always be given.
    ''' </summary>
    Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
    End Sub

    Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
    End Sub

    Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pbolThrowException As Boolean)
        Try
            Using lActRegHiveKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' False means a missing subkey is not an error. A subkey that still has subkeys of
                ' its own makes DeleteSubKey throw, and that error reaches the caller only when
                ' pbolThrowException is True.
                lActRegHiveKey.DeleteSubKey(pstrSubKey, False)
                lActRegHiveKey.Close()
            End Using
        Catch ex As Exception
            ' Throw without an argument rethrows with the original stack trace; otherwise the
            ' error is dropped without any logging.
            If pbolThrowException = True Then
                Throw
            End If
        End Try
    End Sub

    Public Shared Sub DelRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub

    Public Shared Sub DelRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub

    Private Shared Sub DelRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean)
        'only one single value can be deleted nothing else
        'within the key is changed - in this case "pstrSubKey" 
        Try
            Using lActRegHiveKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

                ' Opened writable. A missing key yields Nothing: there is nothing to delete.
                Using lActRegSubKey = lActRegHiveKey.OpenSubKey(pstrSubKey, True)
                    ' Exit Try leaves both Using blocks, which still dispose the keys even though
                    ' the Close calls are skipped.
                    If IsNothing(lActRegSubKey) Then Exit Try
                    ' False means a missing value is ignored rather than raising an error.
                    lActRegSubKey.DeleteValue(pstrValueName, False)
                    lActRegSubKey.Close()
                End Using

                lActRegHiveKey.Close()
            End Using

        Catch ex As Exception
            If pbolThrowException = True Then
                Throw
            End If
        End Try
    End Sub

    Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
        Return GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
    End Function

    Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
        Return GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
    End Function

    Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As String
        Dim lstrRetValue As String = Nothing

        Try
            ' The flag is passed on, so with it False GetRegValue already swallows registry errors
            ' and this Catch only sees failures of the conversion below.
            Dim lRetValue = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
            If Not IsNothing(lRetValue) Then
                ' Any value kind is converted with ToString, e.g. a DWORD 5 read as Integer 5
                ' becomes "5"; a missing key or value leaves the result Nothing.
                lstrRetValue = lRetValue.ToString
            End If

        Catch ex As Exception
            If pbolThrowException = True Then
                Throw
            End If
        End Try

        Return lstrRetValue
    End Function

    Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
        Return GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
    End Function

    Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
        Return GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
    End Function

    Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As Object
        Dim lRetValue As Object = Nothing

        Try
            Using lActRegHiveKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' Opened read-only; a missing subkey yields Nothing, and the method then returns
                ' Nothing.
                Using lActRegSubKey = lActRegHiveKey.OpenSubKey(pstrSubKey)
                    If IsNothing(lActRegSubKey) Then Exit Try

                    ' GetValue returns Nothing for a missing value name and, by default, expands
                    ' environment variables in expandable string values.
                    Dim lRetValue2 = lActRegSubKey.GetValue(pstrValueName)

                    If Not IsNothing(lRetValue2) Then
                        lRetValue = lRetValue2
                    End If

                    lActRegSubKey.Close()
                End Using

                lActRegHiveKey.Close()
            End Using

        Catch ex As Exception
            If pbolThrowException = True Then
                Throw
            End If
        End Try

        Return lRetValue
    End Function

    Public Shared Sub SetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Public Shared Sub SetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pValue As Object, pbolThrowException As Boolean)
        Try
            Using lActRegHiveKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' CreateSubKey opens the key writable if it exists and otherwise creates it along
                ' with any missing parent keys.
                Using lActRegSubKey = lActRegHiveKey.CreateSubKey(pstrSubKey)
                    If IsNothing(lActRegSubKey) Then
                        ' This exception goes through the same Catch, so it reaches the caller
                        ' only when pbolThrowException is True.
                        Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
                    Else
                        ' The registry kind is chosen from the .NET type of pValue, e.g. Integer
                        ' becomes a DWORD and String a string value.
                        lActRegSubKey.SetValue(pstrValueName, pValue)
                    End If

                    lActRegSubKey.Close()
                End Using

                lActRegHiveKey.Close()
            End Using

        Catch ex As Exception
            If pbolThrowException = True Then
                Throw
            End If
        End Try
    End Sub

End Class
End Namespace
