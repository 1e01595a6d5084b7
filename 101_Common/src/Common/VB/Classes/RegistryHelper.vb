' Reads, writes and deletes registry values and keys in a chosen hive. Each public method fixes
' the 32-bit or 64-bit registry view and forwards to a private worker, which opens the base key
' for that view, then the subkey, and disposes both through Using blocks. Every worker catches all
' exceptions and rethrows them only when pbolThrowException is True; otherwise a failed read
' returns Nothing and a failed write or delete does nothing. GetRegString builds on GetRegValue.
Imports Microsoft.Win32

Namespace Common.VB.Classes
Public Class RegistryHelper

    Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
    End Sub
    Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
    End Sub
    ''' <summary>
    ''' A missing subkey is ignored because DeleteSubKey gets False as its second argument; a key
    ''' that still has subkeys makes DeleteSubKey throw, which surfaces only with pbolThrowException
    ''' set.
    ''' </summary>
    Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pbolThrowException As Boolean)
        Try

            Using rkBaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

                rkBaseKey.DeleteSubKey(pstrSubKey, False)

                ' Close releases the handle here; the Dispose that End Using calls afterwards then
                ' has nothing left to release.
                rkBaseKey.Close()

            End Using

        Catch ex As Exception

            If pbolThrowException Then Throw

        End Try
    End Sub

    Public Shared Sub DelRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub
    Public Shared Sub DelRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub
    ''' <summary>
    ''' Deleting a value that does not exist is silent, because DeleteValue is called with False as
    ''' its second argument.
    ''' </summary>
    Private Shared Sub DelRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean)
        Try

            Using rkBaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' Opened writable because deleting a value needs write access. A missing subkey
                ' gives Nothing here: there is nothing to delete.
                Using rkSubKey As RegistryKey = rkBaseKey.OpenSubKey(pstrSubKey, True)
                    ' Exit Try leaves the Try block, and both Using blocks still dispose their
                    ' keys on the way out.
                    If IsNothing(rkSubKey) Then Exit Try

                    rkSubKey.DeleteValue(pstrValueName, False)

                    rkSubKey.Close()
                End Using
                rkBaseKey.Close()
            End Using

        Catch ex As Exception

            If pbolThrowException Then Throw

        End Try
    End Sub

    Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
        Dim strReturn As String = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
        Return strReturn
    End Function
    Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
        Dim strReturn As String = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
        Return strReturn
    End Function
    ''' <summary>
    ''' Returns the value's ToString text, so a DWORD value 5 comes back as "5"; a missing key or
    ''' value gives Nothing. The flag is handed on to GetRegValue, so when it is set, the exception
    ''' raised there is rethrown here as well.
    ''' </summary>
    Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As String
        Dim strReturn As String = Nothing

        Try

            Dim objValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
            If Not IsNothing(objValue) Then
                strReturn = objValue.ToString
            End If

        Catch ex As Exception

            If pbolThrowException Then Throw

        End Try

        Return strReturn
    End Function

    Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
        Dim objReturn As Object = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
        Return objReturn
    End Function
    Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
        Dim objReturn As Object = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
        Return objReturn
    End Function
    ''' <summary>
    ''' Opens the subkey read-only and returns the raw object from RegistryKey.GetValue, whose type
    ''' follows the stored kind, such as String for REG_SZ and Integer for REG_DWORD; Nothing when
    ''' the subkey or value is missing or an error was swallowed.
    ''' </summary>
    Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As Object
        Dim objReturn As Object = Nothing

        Try

            Using rkBaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                Using rkSubKey As RegistryKey = rkBaseKey.OpenSubKey(pstrSubKey)
                    ' Exit Function returns the function's default value, Nothing, without
                    ' reaching the Return below; the Using blocks still dispose their keys.
                    If IsNothing(rkSubKey) Then Exit Function

                    Dim objValue As Object = rkSubKey.GetValue(pstrValueName)
                    If Not IsNothing(objValue) Then
                        objReturn = objValue
                    End If

                    rkSubKey.Close()
                End Using
                rkBaseKey.Close()
            End Using

        Catch ex As Exception

            If pbolThrowException Then Throw

        End Try

        Return objReturn
    End Function

    Public Shared Sub SetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub
    Public Shared Sub SetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub
    ''' <summary>
    ''' CreateSubKey opens the subkey writable and creates every missing part of the path, so the
    ''' value can also be set under a key that did not exist yet.
    ''' </summary>
    Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pValue As Object, pbolThrowException As Boolean)
        Try

            Using rkBaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                Using rkSubKey As RegistryKey = rkBaseKey.CreateSubKey(pstrSubKey)
                    ' This exception goes through the same Catch, so with pbolThrowException False
                    ' this failure is silent too.
                    If IsNothing(rkSubKey) Then Throw New Exception("Registry-Key '" + pstrSubKey + "' konnte nicht erstellt werden.")

                    ' SetValue picks the registry kind from the .NET type: a String is stored as
                    ' REG_SZ, an Integer as REG_DWORD.
                    rkSubKey.SetValue(pstrValueName, pValue)

                    rkSubKey.Close()
                End Using
                rkBaseKey.Close()
            End Using

        Catch ex As Exception

            If pbolThrowException Then Throw

        End Try
    End Sub

End Class
End Namespace
