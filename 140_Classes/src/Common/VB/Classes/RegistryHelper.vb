' Reads, writes and deletes Windows registry keys and values under an explicit 32-bit or 64-bit
' registry view, whichever bitness the process itself runs with. Each public 32/64 pair only fixes
' the RegistryView and forwards to one private worker. The worker opens the base key for hive and
' view, then the subkey, and disposes both through Using blocks. Every worker wraps its work in
' Try/Catch and drops any exception unless the throw flag is True, so by default a failure shows
' up only as a missing result or an unchanged registry.
Imports Microsoft.Win32

Namespace Common.VB.Classes
  Public Class RegistryHelper

#Region " Interface "

    ''' <summary>
    ''' Unlike the value methods, the throw flag has no default here, so callers must state it.
    ''' </summary>
    Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
      DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
    End Sub

    Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
      DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
    End Sub


    Public Shared Sub DelRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
      DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub

    Public Shared Sub DelRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
      DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
    End Sub


    ''' <summary>
    ''' Returns Nothing when the subkey or value is absent, or when reading fails with the flag
    ''' False; otherwise it returns the value's ToString text.
    ''' </summary>
    Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
      Dim strRegValue As String = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
      Return strRegValue
    End Function


    Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
      Dim strRegValue As String = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
      Return strRegValue
    End Function


    ''' <summary>
    ''' Returns the raw object that GetValue delivers, for example an Integer for a DWORD or a
    ''' String for REG_SZ, or Nothing when it is absent.
    ''' </summary>
    Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
      Dim objRegValue As Object = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
      Return objRegValue
    End Function

    Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
      Dim objRegValue As Object = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
      Return objRegValue
    End Function


    ''' <summary>
    ''' The subkey path is created first if it does not exist yet.
    ''' </summary>
    Public Shared Sub SetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
      SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

    Public Shared Sub SetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
      SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
    End Sub

#End Region ' Interface

#Region " Methods "

    Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pbolThrowException As Boolean)
      Try
        ' Basis-Registry-Key aufmachen
        Using oRegKeyBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' The False argument makes a missing subkey a no-op instead of an error. A subkey that
          ' still has child subkeys makes DeleteSubKey throw, and the catch below drops that
          ' unless the flag is set.
          oRegKeyBase.DeleteSubKey(pstrSubKey, False)
          oRegKeyBase.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException = True Then Throw
      End Try
    End Sub


    Private Shared Sub DelRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean)
      Try
        ' Basis-Registry-Key aufmachen
        Using oRegKeyBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' Subschlüssel aufmachen
          Using oRegKey As RegistryKey = oRegKeyBase.OpenSubKey(pstrSubKey, True)
            ' A missing subkey means there is nothing to delete. Exit Try leaves both Using
            ' blocks, which still dispose the base key.
            If IsNothing(oRegKey) Then Exit Try
            ' False makes a missing value name a no-op rather than an error.
            oRegKey.DeleteValue(pstrValueName, False)
            oRegKey.Close()
          End Using
          oRegKeyBase.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException = True Then Throw
      End Try
    End Sub


    Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As String
      Dim strRegValue As String = Nothing
      Try
        ' The throw flag is passed through, so with it True an error from GetRegValue is rethrown
        ' there and then again here, unchanged.
        Dim oRegValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
        If IsNothing(oRegValue) = False Then
          ' Non-string values are converted with ToString, so a DWORD holding 5 becomes "5".
          strRegValue = oRegValue.ToString()
        End If
      Catch ex As Exception
        If pbolThrowException = True Then Throw
      End Try
      Return strRegValue
    End Function


    Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As Object
      Dim oRegValue As Object = Nothing
      Try
        ' Basis-Registry-Key aufmachen
        Using oRegKeyBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' Subschlüssel aufmachen
          Using oRegKey As RegistryKey = oRegKeyBase.OpenSubKey(pstrSubKey)
            ' Jumping to LExit leaves both Using blocks, so both keys are still disposed, and the
            ' method returns Nothing.
            If IsNothing(oRegKey) = True Then GoTo LExit
            ' GetValue returns Nothing for a value name that does not exist, which leaves
            ' oRegValue at Nothing.
            Dim oValue As Object = oRegKey.GetValue(pstrValueName)
            If IsNothing(oValue) = False Then
              oRegValue = oValue
            End If
            oRegKey.Close()
          End Using
          oRegKeyBase.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException = True Then Throw
      End Try
LExit:
      Return oRegValue
    End Function


    Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pValue As Object, pbolThrowException As Boolean)
      Try
        ' Basis-Registry-Key aufmachen
        Using oRegKeyBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
          ' Subschlüssel aufmachen
          Using oRegKey As RegistryKey = oRegKeyBase.CreateSubKey(pstrSubKey)
            If IsNothing(oRegKey) = True Then
              ' This exception is dropped by the catch below like any other error unless the flag
              ' is True.
              Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
            End If
            ' The registry kind is chosen from the runtime type of pValue: an Integer is stored as
            ' DWORD, a String as REG_SZ.
            oRegKey.SetValue(pstrValueName, pValue)
            oRegKey.Close()
          End Using
          oRegKeyBase.Close()
        End Using
      Catch ex As Exception
        If pbolThrowException = True Then Throw
      End Try
    End Sub

#End Region ' Methods

  End Class
End Namespace
