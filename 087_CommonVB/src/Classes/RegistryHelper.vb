' Wraps reads, writes and deletions of registry keys and values in a chosen hive. Each public
' method only fixes the 32- or 64-bit registry view and forwards to one private worker. The worker
' opens the base key for that view, opens or creates the subkey, acts on it and disposes both
' keys. Every worker catches any exception and rethrows it only when the caller passes True for
' the throw flag; otherwise failures are swallowed and readers return Nothing.
Imports Microsoft.Win32

Namespace Classes
Public Class RegistryHelper

#Region "Methods"

    ''' <summary>
    ''' The 32 and 64 suffixes choose the registry view, so under WOW64 redirection the same subkey
    ''' path can reach different keys.
    ''' </summary>
    Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
    End Sub

    Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
    End Sub

    Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pbolThrowException As Boolean)
        Try
            Using BaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' False means a missing subkey is not an error. A subkey that still has child keys
                ' makes DeleteSubKey throw, and that exception reaches the catch below.
                Call BaseKey.DeleteSubKey(pstrSubKey, False)
                BaseKey.Close()
            End Using
        Catch ex As Exception
            ' Throw alone rethrows the original exception with its stack trace. With the flag
            ' False, every failure, such as missing access rights, is ignored.
            If pbolThrowException Then Throw

        End Try
    End Sub

    Public Shared Sub DelRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String,
                                    Optional pbolThrowException As Boolean = False)

        DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)

    End Sub

    Public Shared Sub DelRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String,
                                    Optional pbolThrowException As Boolean = False)

        DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)

    End Sub

    Private Shared Sub DelRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String,
                                   pstrValueName As String, pbolThrowException As Boolean)

        Try
            Using BaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' The subkey is opened writable because DeleteValue needs write access.
                Using SubKey As RegistryKey = BaseKey.OpenSubKey(pstrSubKey, True)
                    ' A missing subkey leaves the Try early. The Using blocks still dispose the
                    ' open base key, and nothing is thrown even when the throw flag is set.
                    If IsNothing(SubKey) Then Exit Try
                    ' False here too accepts a value that does not exist.
                    Call SubKey.DeleteValue(pstrValueName, False)
                    SubKey.Close()
                End Using
                BaseKey.Close()
            End Using
        Catch ex As Exception
            If pbolThrowException Then Throw

        End Try

    End Sub

    Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String,
                                        Optional pbolThrowException As Boolean = False) As String

        Dim objReturn As String = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)

        Return objReturn

    End Function

    Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String,
                                        Optional pbolThrowException As Boolean = False) As String

        Dim objReturn As String = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)

        Return objReturn

    End Function

    ''' <summary>
    ''' Converts whatever GetRegValue returns with ToString. For example, a DWORD 42 becomes "42",
    ''' while a REG_MULTI_SZ array becomes its type name, not its strings.
    ''' </summary>
    Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String,
                                    pstrValueName As String, pbolThrowException As Boolean) As String

        Dim strReturn As String = Nothing

        Try
            ' The throw flag is passed on, so with True an inner failure surfaces here and is
            ' rethrown by this catch. With False, GetRegValue has already returned Nothing.
            Dim objRegistryValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)

            If Not IsNothing(objRegistryValue) Then
                strReturn = objRegistryValue.ToString()
            End If
        Catch ex As Exception
            If pbolThrowException Then Throw

        End Try

        Return strReturn

    End Function

    Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String,
                                    Optional pbolThrowException As Boolean = False) As Object

        Dim objReturn As Object = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)

        Return objReturn

    End Function

    Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String,
                                    Optional pbolThrowException As Boolean = False) As Object

        Dim objReturn As Object = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)

        Return objReturn

    End Function

    ''' <summary>
    ''' Returns the raw value object, typed by its registry kind (String, Integer, Long, Byte() or
    ''' String()). Returns Nothing when the subkey or value is missing or cannot be read.
    ''' </summary>
    Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String,
                                   pstrValueName As String, pbolThrowException As Boolean) As Object

        Dim objReturn As Object = Nothing

        Try
            Using BaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' Opened read-only, which is enough for GetValue.
                Using SubKey As RegistryKey = BaseKey.OpenSubKey(pstrSubKey)
                    If Not IsNothing(SubKey) Then
                        ' Without options, GetValue expands environment variables in REG_EXPAND_SZ
                        ' strings.
                        Dim objRegistryValue As Object = SubKey.GetValue(pstrValueName)

                        If Not IsNothing(objRegistryValue) Then
                            objReturn = objRegistryValue
                        End If

                        SubKey.Close()
                    End If
                End Using
                BaseKey.Close()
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
    ''' Creates missing subkeys on the way, so writing under a new path needs no separate create
    ''' step.
    ''' </summary>
    Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pValue As Object, pbolThrowException As Boolean)
        Try
            Using BaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' CreateSubKey opens the key writable if it exists. If it does not, it creates it
                ' along with any intermediate keys.
                Using objSubKey As RegistryKey = BaseKey.CreateSubKey(pstrSubKey)
                    If IsNothing(objSubKey) Then
                        ' This exception is also governed by the throw flag below, so with False a
                        ' failed creation passes without notice.
                        Throw New Exception($"Registry-Key '{pstrSubKey}' konnte nicht erstellt werden.")
                    End If
                    ' The registry kind follows the .NET type of pValue: Integer becomes a DWORD,
                    ' String a REG_SZ, String() a REG_MULTI_SZ and Byte() a REG_BINARY.
                    objSubKey.SetValue(pstrValueName, pValue)
                    objSubKey.Close()
                End Using
                BaseKey.Close()
            End Using
        Catch ex As Exception
            If pbolThrowException Then Throw

        End Try
    End Sub

#End Region

End Class
End Namespace
