' Reads, writes and deletes registry keys and values in an explicitly chosen 32-bit or 64-bit
' registry view. Each public 32/64 pair only fixes the RegistryView and forwards to one private
' worker. That worker opens the hive's base key in that view, acts on the subkey and disposes both
' keys. Every worker catches all exceptions and rethrows them only when pbolThrowException is
' True; otherwise failures are swallowed and reads return Nothing.
Namespace Classes
    Public Class RegistryHelper
        ''' <summary>
        ''' Unlike the value methods, the key deletion pair has no default for pbolThrowException,
        ''' so callers must decide explicitly.
        ''' </summary>
        Public Shared Sub DelRegKey32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
            DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pbolThrowException)
        End Sub

        Public Shared Sub DelRegKey64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
            DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pbolThrowException)
        End Sub

        ''' <summary>
        ''' DeleteSubKey with False does not fail on a missing subkey, but a key that still has
        ''' subkeys throws, which surfaces only when pbolThrowException is True.
        ''' </summary>
        Private Shared Sub DelRegKey(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
            Try
                Using _RegistryBase As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                    _RegistryBase.DeleteSubKey(pstrSubKey, False)
                    _RegistryBase.Close()
                End Using
            Catch ex As Exception
                If pbolThrowException Then
                    Throw
                End If
            End Try

        End Sub

        Public Shared Sub DelRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False)
            DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
        End Sub

        Public Shared Sub DelRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False)
            DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
        End Sub

        ''' <summary>
        ''' The subkey is opened writable because DeleteValue needs write access; passing False to
        ''' DeleteValue makes a missing value a no-op.
        ''' </summary>
        Private Shared Sub DelRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pbolThrowException As Boolean)
            Try
                Using _RegistryBase As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                    ' OpenSubKey returns Nothing for a missing key; then there is nothing to delete.
                    Using _RegistryKey As Microsoft.Win32.RegistryKey = _RegistryBase.OpenSubKey(pstrSubKey, True)
                        ' Exit Try leaves both Using blocks, which still dispose the base key.
                        If IsNothing(_RegistryKey) Then Exit Try
                        _RegistryKey.DeleteValue(pstrValueName, False)
                        _RegistryKey.Close()
                    End Using
                    _RegistryBase.Close()
                End Using
            Catch ex As Exception
                If pbolThrowException Then
                    Throw
                End If
            End Try
        End Sub

        Public Shared Function GetRegString32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As String
            Dim _returnStr As String = GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
            Return _returnStr
        End Function

        Public Shared Function GetRegString64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As String
            Dim _returnStr As String = GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
            Return _returnStr
        End Function

        ''' <summary>
        ''' Delegates to GetRegValue with the same flag and converts the result with ToString, so a
        ''' DWORD of 5 comes back as "5"; a missing key or value yields Nothing, not an empty
        ''' string.
        ''' </summary>
        Private Shared Function GetRegString(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pbolThrowException As Boolean) As String
            Dim _returnStr As String = Nothing
            Try
                Dim _regValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
                If Not IsNothing(_regValue) Then
                    _returnStr = _regValue.ToString()
                End If
            Catch ex As Exception
                ' With the flag set, errors rethrown by GetRegValue pass through here again
                ' unchanged.
                If pbolThrowException Then
                    Throw
                End If
            End Try
            Return _returnStr
        End Function

        ''' <summary>
        ''' Returns the raw object rather than a string, so callers cast it to the .NET type
        ''' matching the stored kind.
        ''' </summary>
        Public Shared Function GetRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As Object
            Dim _returnValue As Object = GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
            Return _returnValue
        End Function

        Public Shared Function GetRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As Object
            Dim _returnValue As Object = GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
            Return _returnValue
        End Function

        ''' <summary>
        ''' Opens the subkey read-only. The result is Nothing when the subkey or value does not
        ''' exist or an error is swallowed, otherwise the object from GetValue.
        ''' </summary>
        Private Shared Function GetRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pbolThrowException As Boolean) As Object
            Dim _returnValue As Object = Nothing
            Try
                Using _RegistryBase As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                    Using _RegistryKey As Microsoft.Win32.RegistryKey = _RegistryBase.OpenSubKey(pstrSubKey)
                        If Not IsNothing(_RegistryKey) Then
                            ' An empty value name reads the key's default value.
                            Dim _value As Object = _RegistryKey.GetValue(pstrValueName)
                            If Not IsNothing(_value) Then
                                _returnValue = _value
                            End If
                            _RegistryKey.Close()
                        End If
                    End Using
                    _RegistryBase.Close()
                End Using
            Catch ex As Exception
                If pbolThrowException Then
                    Throw
                End If
            End Try
            Return _returnValue
        End Function

        ''' <summary>
        ''' By default a failed write, such as a denied write to a protected hive, passes without
        ''' any signal.
        ''' </summary>
        Public Shared Sub SetRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pValue As Object, Optional ByVal pbolThrowException As Boolean = False)
            SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
        End Sub

        Public Shared Sub SetRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pValue As Object, Optional ByVal pbolThrowException As Boolean = False)
            SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
        End Sub

        ''' <summary>
        ''' CreateSubKey opens the subkey for writing or creates it with any missing parent keys, so
        ''' no prior create step is required.
        ''' </summary>
        Private Shared Sub SetRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pValue As Object, ByVal pbolThrowException As Boolean)
            Try
                Using _RegistryBase As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
                    Using _RegistryKey As Microsoft.Win32.RegistryKey = _RegistryBase.CreateSubKey(pstrSubKey)
                        ' A Nothing result is turned into an exception so it follows the same
                        ' pbolThrowException rule as other failures.
                        If IsNothing(_RegistryKey) Then
                            Throw New System.Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
                        End If

                        ' SetValue picks the registry kind from the .NET type, e.g. an Integer is
                        ' stored as DWORD and a String as REG_SZ.
                        _RegistryKey.SetValue(pstrValueName, pValue)
                        _RegistryKey.Close()
                    End Using
                    _RegistryBase.Close()
                End Using
            Catch ex As Exception
                If pbolThrowException Then
                    Throw
                End If
            End Try
        End Sub
    End Class

End Namespace
