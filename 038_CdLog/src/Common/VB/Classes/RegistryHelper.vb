' Reads, writes and deletes registry values and keys in an explicitly chosen 32-bit or 64-bit
' registry view, whatever the bitness of the running process. Each public 32/64 pair only fixes
' the RegistryView and hands off to one private worker. That worker opens the hive's base key,
' opens or creates the subkey, and releases both through Using. Every worker catches all
' exceptions and rethrows them only when the caller's flag is set; otherwise failures are silent
' and the readers return Nothing. GetRegString is layered on GetRegValue, so both share the same
' missing-key and error handling.
Imports System.Security
Imports Microsoft.Win32

Namespace Common.VB.Classes
Public Class RegistryHelper

    ''' <summary>
    ''' On 64-bit Windows the 32-bit view is the WOW64-redirected part of the registry, while the
    ''' 64-bit view is the native one. Unlike the value helpers, the throw flag here is required.
    ''' </summary>
    Public Shared Sub DelRegKey32(ByVal penuRegHive As RegistryHive,
                                  ByVal pstrSubKey As String,
                                  ByVal pbolThrowException As Boolean)
        DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pbolThrowException)
    End Sub

    Public Shared Sub DelRegKey64(ByVal penuRegHive As RegistryHive,
                                  ByVal pstrSubKey As String,
                                  ByVal pbolThrowException As Boolean)
        DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pbolThrowException)
    End Sub

    ''' <summary>
    ''' Passing False to DeleteSubKey makes a missing subkey a no-op instead of an error. A key that
    ''' still has child subkeys makes DeleteSubKey throw, and that exception is then swallowed or
    ''' rethrown according to the flag.
    ''' </summary>
    Private Shared Sub DelRegKey(ByVal penuRegHive As RegistryHive,
                                 ByVal penuRegView As RegistryView,
                                 ByVal pstrSubKey As String,
                                 ByVal pbolThrowException As Boolean)

        Try
            Using key As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                key.DeleteSubKey(pstrSubKey, False)
                key.Close()
            End Using
        Catch ex As System.Exception
            ' A bare Throw rethrows the caught exception with its original stack trace intact.
            If (pbolThrowException) Then Throw
        End Try

    End Sub

    Public Shared Sub DelRegValue32(ByVal penuRegHive As RegistryHive,
                                    ByVal pstrSubKey As String,
                                    ByVal pstrValueName As String,
                          Optional ByVal pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub

    Public Shared Sub DelRegValue64(ByVal penuRegHive As RegistryHive,
                                    ByVal pstrSubKey As String,
                                    ByVal pstrValueName As String,
                          Optional ByVal pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub

    ''' <summary>
    ''' A missing subkey and a missing value both end quietly, so calling this twice for the same
    ''' value is harmless.
    ''' </summary>
    Private Shared Sub DelRegValue(ByVal penuRegHive As RegistryHive,
                                   ByVal penuRegView As RegistryView,
                                   ByVal pstrSubKey As String,
                                   ByVal pstrValueName As String,
                                   ByVal pbolThrowException As Boolean)

        Try
            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' The subkey is opened writable because DeleteValue on a read-only handle throws
                ' UnauthorizedAccessException.
                Using subKey As RegistryKey = baseKey.OpenSubKey(pstrSubKey, True)

                    ' Leaving the Sub from inside the Using blocks still disposes both the base
                    ' key and the subkey.
                    If IsNothing(subKey) Then Exit Sub

                    ' Passing False means an absent value name is not treated as an error.
                    subKey.DeleteValue(pstrValueName, False)

                    subKey.Close()
                End Using
                baseKey.Close()
            End Using
        Catch ex As System.Exception
            If (pbolThrowException) Then Throw
        End Try

    End Sub

    Public Shared Function GetRegString32(ByVal penuRegHive As RegistryHive,
                                          ByVal pstrSubKey As String,
                                          ByVal pstrValueName As String,
                                Optional ByVal pbolThrowException As Boolean = False) As String
        Dim lstrResult As String = GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
        Return lstrResult
    End Function

    Public Shared Function GetRegString64(ByVal penuRegHive As RegistryHive,
                                          ByVal pstrSubKey As String,
                                          ByVal pstrValueName As String,
                                Optional ByVal pbolThrowException As Boolean = False) As String
        Dim lstrResult As String = GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
        Return lstrResult
    End Function

    ''' <summary>
    ''' The raw value is turned into text with ToString. For example, a REG_DWORD holding 42 comes
    ''' back as "42". Nothing from GetRegValue, meaning a missing key, a missing value or a
    ''' suppressed error, stays Nothing.
    ''' </summary>
    Private Shared Function GetRegString(ByVal penuRegHive As RegistryHive,
                                         ByVal penuRegView As RegistryView,
                                         ByVal pstrSubKey As String,
                                         ByVal pstrValueName As String,
                                         ByVal pbolThrowException As Boolean) As String

        Dim lstrResult As String = Nothing

        Try

            Dim lValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)

            If Not IsNothing(lValue) Then lstrResult = lValue.ToString

        Catch ex As System.Exception
            ' GetRegValue only lets exceptions through when the flag is already set, so this
            ' handler mainly keeps the same flag rule for anything raised during the conversion.
            If (pbolThrowException) Then Throw
        End Try

        Return lstrResult
    End Function

    ''' <summary>
    ''' Returns the raw registry object, such as Integer, String or String(), so callers can cast it
    ''' to the type they expect.
    ''' </summary>
    Public Shared Function GetRegValue32(ByVal penuRegHive As RegistryHive,
                                     ByVal pstrSubKey As String,
                                     ByVal pstrValueName As String,
                           Optional ByVal pbolThrowException As Boolean = False) As Object
        Dim lResult As Object = GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
        Return lResult
    End Function

    Public Shared Function GetRegValue64(ByVal penuRegHive As RegistryHive,
                                     ByVal pstrSubKey As String,
                                     ByVal pstrValueName As String,
                           Optional ByVal pbolThrowException As Boolean = False) As Object
        Dim lResult As Object = GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
        Return lResult
    End Function

    ''' <summary>
    ''' The subkey is opened read-only, which is enough for GetValue and works where write access is
    ''' not granted.
    ''' </summary>
    Private Shared Function GetRegValue(ByVal penuRegHive As RegistryHive,
                                        ByVal penuRegView As RegistryView,
                                        ByVal pstrSubKey As String,
                                        ByVal pstrValueName As String,
                                        ByVal pbolThrowException As Boolean) As Object

        Dim lResult As Object = Nothing

        Try
            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                Using subKey As RegistryKey = baseKey.OpenSubKey(pstrSubKey)

                    ' Exit Function returns the function's implicit result, which is Nothing,
                    ' after the Using blocks dispose both keys.
                    If IsNothing(subKey) Then Exit Function

                    ' GetValue returns Nothing for an absent value name, and by default it expands
                    ' environment variables in REG_EXPAND_SZ data.
                    Dim lValue As Object = subKey.GetValue(pstrValueName)

                    If Not IsNothing(lValue) Then lResult = lValue

                    subKey.Close()
                End Using
                baseKey.Close()
            End Using
        Catch ex As System.Exception
            If (pbolThrowException) Then Throw
        End Try

        Return lResult
    End Function

    Public Shared Sub SetRegValue32(ByVal penuRegHive As RegistryHive,
                                     ByVal pstrSubKey As String,
                                     ByVal pstrValueName As String,
                                     ByVal pValue As Object,
                           Optional ByVal pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Public Shared Sub SetRegValue64(ByVal penuRegHive As RegistryHive,
                                     ByVal pstrSubKey As String,
                                     ByVal pstrValueName As String,
                                     ByVal pValue As Object,
                           Optional ByVal pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    ''' <summary>
    ''' CreateSubKey opens an existing key for writing or creates the whole missing path, so callers
    ''' need not create parent keys first.
    ''' </summary>
    Private Shared Sub SetRegValue(ByVal penuRegHive As RegistryHive,
                                    ByVal penuRegView As RegistryView,
                                    ByVal pstrSubKey As String,
                                    ByVal pstrValueName As String,
                                    ByVal pValue As Object,
                                    ByVal pbolThrowException As Boolean)

        Try
            Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                Using subKey As RegistryKey = baseKey.CreateSubKey(pstrSubKey)

                    ' The thrown message is caught by the handler below like any other failure, so
                    ' it reaches the caller only when the flag is set.
                    If (IsNothing(subKey)) Then
                        Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
                    End If

                    ' SetValue infers the registry kind from the object type: Integer is stored as
                    ' DWord, String as String, String() as MultiString and Byte() as Binary. Other
                    ' types, such as Long, are stored as their string form.
                    subKey.SetValue(pstrValueName, pValue)
                    subKey.Close()
                End Using
                baseKey.Close()
            End Using
        Catch ex As Exception
            If pbolThrowException Then Throw
        End Try

    End Sub

End Class
End Namespace
