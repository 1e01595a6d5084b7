' Wraps Microsoft.Win32 registry access in shared methods that read, write and delete values and
' delete keys in a chosen hive, under an explicit 32-bit or 64-bit registry view. Each public
' 32/64 pair only fixes the RegistryView and forwards to one private worker. The worker opens the
' base key, works on the subkey and disposes both through Using blocks. Every worker swallows
' exceptions unless the caller passes True for pbolThrowException. So by default a failure is
' silent: reads return Nothing, and writes and deletes change nothing. GetRegString builds on
' GetRegValue.
Imports Microsoft.Win32
Imports Microsoft.VisualBasic

Namespace Common.Classes
Public Class RegistryHelper
#Region "DelRegKey32/64"
  ''' <summary>
  ''' Unlike the other public methods, pbolThrowException has no default here, so every caller of
  ''' the key deletion must choose.
  ''' </summary>
  Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
    DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
  End Sub
  Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
    DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
  End Sub
  ''' <summary>
  ''' Passing False to DeleteSubKey makes a missing subkey a no-op instead of an ArgumentException.
  ''' A key that still has subkeys makes DeleteSubKey throw, and that error reaches the caller only
  ''' when pbolThrowException is True.
  ''' </summary>
  Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, _
                               pstrSubKey As String, pbolThrowException As Boolean)
    Try
      ' On 64-bit Windows the 32-bit view is redirected, so the same subkey path can name
      ' different keys in the two views.
      Using oHKLM = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
        oHKLM.DeleteSubKey(pstrSubKey, False)
        oHKLM.Close()
      End Using
    Catch ex As Exception
      If pbolThrowException Then Throw
    End Try
  End Sub
#End Region

#Region "DelRegValue32/64"
  Public Shared Sub DelRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                  Optional pbolThrowException As Boolean = False)
    DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
  End Sub
  Public Shared Sub DelRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                  Optional pbolThrowException As Boolean = False)
    DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
  End Sub
  Private Shared Sub DelRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, _
                                 pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean)
    Try
      Using oHKLM = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
        ' Opened writable because DeleteValue needs write access. A missing subkey yields Nothing
        ' here: there is nothing to delete.
        Using oKey = oHKLM.OpenSubKey(pstrSubKey, True)
          ' Exit Try leaves through the Using blocks, so both keys are still disposed. DeleteValue
          ' with False likewise ignores a value that does not exist.
          If IsNothing(oKey) Then Exit Try
          oKey.DeleteValue(pstrValueName, False)
          oKey.Close()
        End Using

        oHKLM.Close()
      End Using
    Catch ex As Exception
      If pbolThrowException Then Throw
    End Try
  End Sub
#End Region

#Region "GetRegString32/64"
  Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                        Optional pbolThrowException As Boolean = False) As String
    GetRegString32 = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
  End Function
  Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                        Optional pbolThrowException As Boolean = False) As String
    GetRegString64 = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
  End Function
  ''' <summary>
  ''' Any registry value kind is turned into text with ToString, e.g. a DWORD 5 comes back as "5". A
  ''' missing subkey or value gives Nothing, not an empty string. GetRegValue already handles its
  ''' own exceptions with the same flag, so this Catch mainly covers the conversion.
  ''' </summary>
  Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, _
                                       pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As String
    Dim strResult As String = Nothing

    Try
      Dim reg = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
      If Not IsNothing(reg) Then strResult = reg.ToString
    Catch ex As Exception
      If pbolThrowException Then Throw
    End Try

    Return strResult
  End Function
#End Region

#Region "GetRegValue32/64"
  Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                       Optional pbolThrowException As Boolean = False) As Object
    GetRegValue32 = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
  End Function
  Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                       Optional pbolThrowException As Boolean = False) As Object
    GetRegValue64 = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
  End Function
  Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, _
                                      pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As Object
    Dim oResult As Object = Nothing

    Try
      Using oHKLM = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
        ' Opened read-only, which is enough for GetValue and also works where the caller lacks
        ' write access.
        Using oKey = oHKLM.OpenSubKey(pstrSubKey)
          If IsNothing(oKey) Then Exit Try
          ' GetValue returns Nothing for a value name that does not exist, so oResult stays
          ' Nothing.
          Dim objRes = oKey.GetValue(pstrValueName)
          If Not IsNothing(objRes) Then oResult = objRes
          oKey.Close()
        End Using
        oHKLM.Close()
      End Using
    Catch ex As Exception
      If pbolThrowException Then Throw
    End Try

    Return oResult
  End Function
#End Region

#Region "SetRegValue32/64"
  Public Shared Sub SetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                  pValue As Object, Optional pbolThrowException As Boolean = False)
    SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
  End Sub
  Public Shared Sub SetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, _
                                  pValue As Object, Optional pbolThrowException As Boolean = False)
    SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
  End Sub
  Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, _
                                 pstrSubKey As String, pstrValueName As String, _
                                 pValue As Object, pbolThrowException As Boolean)
    Try
      Using oHKLM = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
        ' CreateSubKey opens the subkey writable and creates it, including any missing parent
        ' keys, when needed. SetRegValue therefore also works for a path that does not exist yet.
        Using oKey As RegistryKey = oHKLM.CreateSubKey(pstrSubKey)
          ' This exception is raised inside the Try, so when pbolThrowException is False it is
          ' swallowed like any other failure.
          If IsNothing(oKey) Then Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
          ' SetValue picks the registry kind from the runtime type of pValue, e.g. an Integer is
          ' stored as a DWORD and a String as a string value.
          oKey.SetValue(pstrValueName, pValue)
          oKey.Close()
        End Using
        oHKLM.Close()
      End Using
    Catch ex As Exception
      If pbolThrowException Then Throw
    End Try
  End Sub
#End Region


End Class
End Namespace
