' Reads, writes and deletes Windows registry keys and values in a chosen hive, using the 32- or
' 64-bit view named by the public method's suffix. Each public method forwards to one private
' worker, which opens the base key for that view, acts on the subkey and disposes both keys.
' Errors are swallowed unless pbolThrowException is True, in which case the original exception is
' rethrown. A swallowed read returns Nothing.
Imports Microsoft.Win32

Namespace Common.VB.Classes

  Public Class RegistryHelper

    ''' <summary>
    ''' Registry32 is the redirected view a 32-bit process sees on 64-bit Windows. Unlike the value
    ''' methods, both key deleters take pbolThrowException as a required argument.
    ''' </summary>
    Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
      DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
    End Sub

    Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
      DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
    End Sub

    Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pbolThrowException As Boolean)
      Try
        Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' False makes a missing subkey no error. A subkey that still has child keys makes
          ' DeleteSubKey throw, and that is swallowed unless pbolThrowException is True.
          baseKey.DeleteSubKey(pstrSubKey, False)
          baseKey.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException Then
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
      Try
        Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' Opened writable because DeleteValue needs write access. A missing subkey gives Nothing:
          ' there is nothing to delete.
          Using subKey As RegistryKey = baseKey.OpenSubKey(pstrSubKey, True)
            ' Exit Try leaves both Using blocks, so both keys are still disposed. A missing value
            ' is ignored as well, because DeleteValue is called with False.
            If IsNothing(subKey) Then Exit Try
            subKey.DeleteValue(pstrValueName, False)
            subKey.Close()
          End Using
          baseKey.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException Then
          Throw
        End If
      End Try
    End Sub

    Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
      Dim result As String = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
      Return result
    End Function

    Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
      Dim result As String = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
      Return result
    End Function

    Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As String
      Dim result As String = Nothing
      Try
        Dim value As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
        If Not IsNothing(value) Then
          ' Non-string data becomes text through ToString; for example, a DWORD of 5 gives "5". A
          ' missing key or value gives Nothing. GetRegValue has already applied the same flag to
          ' its own errors.
          result = value.ToString()
        End If
      Catch ex As Exception
        If pbolThrowException Then
          Throw
        End If
      End Try
      Return result
    End Function

    Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
      Dim result As Object = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
      Return result
    End Function

    Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
      Dim result As Object = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
      Return result
    End Function

    Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As Object
      Dim result As Object = Nothing
      Try
        Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' The subkey is opened read-only. Return inside Using still disposes both keys, so a
          ' missing subkey yields Nothing; GetValue also yields Nothing for a missing value.
          ' Expandable strings come back with their environment variables already expanded.
          Using subKey As RegistryKey = baseKey.OpenSubKey(pstrSubKey)
            If IsNothing(subKey) Then
              Return result
            End If
            Dim value As Object = subKey.GetValue(pstrValueName)
            If Not IsNothing(value) Then
              result = value
            End If
            subKey.Close()
          End Using
          baseKey.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException Then
          Throw
        End If
      End Try
      Return result
    End Function

    Public Shared Sub SetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
      SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Public Shared Sub SetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
      SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pValue As Object, pbolThrowException As Boolean)
      Try
        Using baseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' CreateSubKey opens the key for writing and creates it and any missing parent keys. A
          ' Nothing result is turned into an exception, so the flag decides whether the caller
          ' sees it.
          Using subKey As RegistryKey = baseKey.CreateSubKey(pstrSubKey)
            If IsNothing(subKey) Then
              Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
            End If
            ' SetValue picks the registry type from pValue: Integer becomes DWORD, String a string
            ' value, String() a multi-string and Byte() binary data. Other types, Long among them,
            ' are stored as their ToString text.
            subKey.SetValue(pstrValueName, pValue)
            subKey.Close()
          End Using
          baseKey.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException Then
          Throw
        End If
      End Try
    End Sub

  End Class

End Namespace
