' Reads, writes and deletes registry values and keys. Each public method pair chooses the 32-bit
' or 64-bit registry view and forwards to one private worker. Each worker opens the hive with
' RegistryKey.OpenBaseKey for that view and does its work inside a Try block. Unless the caller
' passes pbolThrowException as True, any exception is swallowed, so failures become silent no-ops
' or a Nothing result. Readers return Nothing when the key or value is missing, and the writer
' creates the key path if needed.
Imports System.Environment
Imports Microsoft.Win32
Imports System.Windows


Namespace Common.Classes


''' <summary>
''' Klasse zum Lesen und Schreiben in die Registry
''' </summary>
Public Class RegistryHelper


#Region "Methods"


    ''' <summary>
    ''' Unlike the other public methods, the throw flag here has no default and must always be
    ''' passed.
    ''' </summary>
    Public Shared Sub DelRegKey32(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
    End Sub

    Public Shared Sub DelRegKey64(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
        DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
    End Sub

    Private Shared Sub DelRegKey(ByVal penuRegHive As RegistryHive, ByVal penuRegView As RegistryView, _
                                 ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
        Try
            Using objHiveKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' False makes a missing subkey a no-op. DeleteSubKey still throws if the subkey
                ' has subkeys of its own; that exception is swallowed unless the flag is set, and
                ' the key stays in place.
                objHiveKey.DeleteSubKey(pstrSubKey, False)
                objHiveKey.Close()
            End Using
        Catch ex As Exception
            If pbolThrowException = True Then Throw
        End Try
    End Sub

    Public Shared Sub DelRegValue32(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                    ByVal pstrValueName As String, _
                                    Optional ByVal pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub

    Public Shared Sub DelRegValue64(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                    ByVal pstrValueName As String, _
                                    Optional ByVal pbolThrowException As Boolean = False)
        DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub

    Private Shared Sub DelRegValue(ByVal penuRegHive As RegistryHive, ByVal penuRegView As RegistryView, _
                                   ByVal pstrSubKey As String, ByVal pstrValueName As String, _
                                   ByVal pbolThrowException As Boolean)
        Try
            Using objHiveKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' The key is opened writable. A missing value or a missing subkey is ignored.
                Using objKey As RegistryKey = objHiveKey.OpenSubKey(pstrSubKey, True)
                    ' Exit Try leaves the block, and both Using statements still dispose their
                    ' keys.
                    If IsNothing(objKey) Then Exit Try
                    objKey.DeleteValue(pstrValueName, False)
                    objKey.Close()
                End Using
                objHiveKey.Close()
            End Using
        Catch ex As Exception
            If pbolThrowException = True Then Throw
        End Try
    End Sub

    Public Shared Function GetRegString32(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                          ByVal pstrValueName As String, _
                                          Optional ByVal pbolThrowException As Boolean = False) As String
        Dim strValue As String = GetRegString(penuRegHive, RegistryView.Registry32, _
                                              pstrSubKey, pstrValueName, pbolThrowException)

        Return strValue
    End Function

    Public Shared Function GetRegString64(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                          ByVal pstrValueName As String, _
                                          Optional ByVal pbolThrowException As Boolean = False) As String
        Dim strValue As String = GetRegString(penuRegHive, RegistryView.Registry64, _
                                              pstrSubKey, pstrValueName, pbolThrowException)

        Return strValue
    End Function

    Private Shared Function GetRegString(ByVal penuRegHive As RegistryHive, ByVal penuRegView As RegistryView, _
                                         ByVal pstrSubKey As String, ByVal pstrValueName As String, _
                                         ByVal pbolThrowException As Boolean) As String

        Dim strStringValue As String = Nothing

        Try
            ' GetRegValue already applies the same throw flag, so with the flag False this call
            ' returns Nothing instead of throwing, and the Catch here mainly guards ToString.
            Dim objValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)

            ' Non-string values are turned into text with ToString, e.g. a DWORD of 5 becomes "5".
            ' A missing value gives Nothing, not an empty string.
            If Not IsNothing(objValue) Then strStringValue = objValue.ToString()
        Catch ex As Exception
            If pbolThrowException = True Then Throw
        End Try

        Return strStringValue
    End Function

    Public Shared Function GetRegValue32(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                         ByVal pstrValueName As String, _
                                         Optional ByVal pbolThrowException As Boolean = False) As Object
        Dim objValue As Object = GetRegValue(penuRegHive, RegistryView.Registry32, _
                                             pstrSubKey, pstrValueName, pbolThrowException)

        Return objValue
    End Function

    Public Shared Function GetRegValue64(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                         ByVal pstrValueName As String, _
                                         Optional ByVal pbolThrowException As Boolean = False) As Object
        Dim objValue As Object = GetRegValue(penuRegHive, RegistryView.Registry64, _
                                             pstrSubKey, pstrValueName, pbolThrowException)

        Return objValue
    End Function

    Private Shared Function GetRegValue(ByVal penuRegHive As RegistryHive, ByVal penuRegView As RegistryView, _
                                        ByVal pstrSubKey As String, ByVal pstrValueName As String, _
                                        ByVal pbolThrowException As Boolean) As Object

        Dim objValue As Object = Nothing

        Try
            Using objHiveKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' The subkey is opened read-only, so reading needs no write access.
                Using objKey As RegistryKey = objHiveKey.OpenSubKey(pstrSubKey)
                    ' GoTo leaves the Try and both Using blocks, which still dispose their keys,
                    ' and returns Nothing when the subkey does not exist.
                    If IsNothing(objKey) = True Then GoTo EndFunction

                    ' GetValue returns Nothing for a missing value and, by default, expands
                    ' environment variables in expandable string values.
                    Dim objTemporaryValue As Object = objKey.GetValue(pstrValueName)

                    If Not IsNothing(objTemporaryValue) Then objValue = objTemporaryValue

                    objKey.Close()
                End Using
                objHiveKey.Close()
            End Using
        Catch ex As Exception
            If pbolThrowException = True Then Throw
        End Try

EndFunction:
        Return objValue
    End Function

    Public Shared Sub SetRegValue32(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                    ByVal pstrValueName As String, _
                                    ByVal pValue As Object, _
                                    Optional ByVal pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Public Shared Sub SetRegValue64(ByVal penuRegHive As RegistryHive, ByVal pstrSubKey As String, _
                                    ByVal pstrValueName As String, _
                                    ByVal pValue As Object, _
                                    Optional ByVal pbolThrowException As Boolean = False)
        SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Private Shared Sub SetRegValue(ByVal penuRegHive As RegistryHive, ByVal penuRegView As RegistryView, _
                                   ByVal pstrSubKey As String, _
                                   ByVal pstrValueName As String, _
                                   ByVal pValue As Object, _
                                   ByVal pbolThrowException As Boolean)
        Try
            Using objHiveKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                ' CreateSubKey opens the key writable and creates any missing keys along the path.
                Using objKey As RegistryKey = objHiveKey.CreateSubKey(pstrSubKey)
                    ' This exception is raised inside the Try, so it is also swallowed unless the
                    ' flag is set.
                    If IsNothing(objKey) = True Then Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")

                    ' SetValue picks the registry type from the .NET type of pValue: an Integer is
                    ' stored as a DWORD, a String as a string value, a String array as a
                    ' multi-string and a Byte array as binary. Other types, Long included, are
                    ' stored as their string form.
                    objKey.SetValue(pstrValueName, pValue)
                    objKey.Close()
                End Using
                objHiveKey.Close()
            End Using
        Catch ex As Exception
            If pbolThrowException = True Then Throw
        End Try
    End Sub

#End Region

End Class


End Namespace
