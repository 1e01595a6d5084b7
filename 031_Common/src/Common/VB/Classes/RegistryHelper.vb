' Reads, writes and deletes Windows registry keys and values under a chosen hive. Each public 32
' or 64 method only fixes the RegistryView and forwards to one private worker, which opens the
' base key in that view. Every worker wraps its work in a Try block: with pbolThrowException False
' any failure is swallowed, and the caller gets Nothing or a silent no-op; with True the original
' exception is rethrown. GetRegString builds on GetRegValue and passes the flag down. Keys are
' opened and disposed within each call, so calls share no state and need no order.
Imports System.Data.OleDb
Imports System.Math
Imports System.Security.AccessControl
Imports Microsoft.Win32



Namespace Common.VB.Classes
''' <summary>
''' Static registry helpers. The 32/64 variants choose the registry view, and errors are swallowed
''' unless pbolThrowException is set.
''' </summary>
Public Class RegistryHelper

   ''' <summary>
   ''' Unlike the other public methods, both key deleters require the flag to be passed explicitly.
   ''' </summary>
   Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
      DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
   End Sub
   Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
      DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
   End Sub
   Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pbolThrowException As Boolean)
      Try
         Using oRegKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
            ' A missing key is not an error. A key that still has subkeys cannot be deleted this
            ' way and throws.
            oRegKey.DeleteSubKey(pstrSubKey, False)
            oRegKey.Close()
         End Using
      Catch ex As Exception
         ' A bare Throw keeps the original exception and its stack trace, so a caller sees, for
         ' example, the InvalidOperationException from a key that still has subkeys.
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
         Dim oRegHive As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
         Using oRegHive
            ' Opened writable for the deletion. A missing key (oRegKey Nothing) or a missing value
            ' is ignored.
            Dim oRegKey As RegistryKey = oRegHive.OpenSubKey(pstrSubKey, True)
            ' Exit Try skips the Close calls below, but the outer Using still disposes oRegHive on
            ' the way out.
            If IsNothing(oRegKey) Then Exit Try
            Using oRegKey
               oRegKey.DeleteValue(pstrValueName, False)
               oRegKey.Close()
            End Using
            oRegHive.Close()
         End Using
      Catch ex As Exception
         If pbolThrowException Then
            Throw
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Registry32 on 64-bit Windows addresses the redirected 32-bit branch. On 32-bit Windows,
   ''' Registry64 falls back to the 32-bit view, so both wrappers read the same data there.
   ''' </summary>
   Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
      Dim strResult As String = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
      Return strResult
   End Function
   Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
      Dim strResult As String = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
      Return strResult
   End Function
   ''' <summary>
   ''' Nothing when the key or value is missing. Non-string values are converted with ToString, e.g.
   ''' DWORD 5 gives "5".
   ''' </summary>
   Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As String
      Dim strResult As String = Nothing
      Try
         ' With pbolThrowException False, GetRegValue has already turned any failure into Nothing.
         ' Access denied then looks the same as a missing value, and this Catch only handles
         ' errors from ToString.
         Dim strValue = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
         If Not IsNothing(strValue) Then
            strResult = strValue.ToString
         End If

      Catch ex As Exception
         If pbolThrowException Then
            Throw
         End If
      End Try

      Return strResult
   End Function

   Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
      Dim objResult As Object = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
      Return objResult
   End Function
   Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
      Dim objResult As Object = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
      Return objResult
   End Function
   Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As Object
      Dim objResult As Object = Nothing
      Try
         Using oRegHive As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
            ' Opened read-only. Exit Try still disposes both keys through the Using blocks.
            Using oRegKey As RegistryKey = oRegHive.OpenSubKey(pstrSubKey)
               If IsNothing(oRegKey) Then Exit Try
               ' Without options, GetValue expands environment variables in expandable string
               ' values and returns Nothing when the value is absent.
               Dim objValue As Object = oRegKey.GetValue(pstrValueName)
               If Not IsNothing(objValue) Then
                  objResult = objValue
               End If
               oRegKey.Close()
            End Using
            oRegHive.Close()
         End Using

      Catch ex As Exception
         If pbolThrowException Then
            Throw
         End If
      End Try

      Return objResult
   End Function

   Public Shared Sub SetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
      SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
   End Sub
   Public Shared Sub SetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
      SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
   End Sub
   ''' <summary>
   ''' If SetValue is given no explicit kind, only Integer, String, String arrays and Byte arrays
   ''' get a matching registry type. Any other object, such as a Long 5, is stored as its string
   ''' "5".
   ''' </summary>
   Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pValue As Object, pbolThrowException As Boolean)
      Try
         Using oRegHive As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
            ' CreateSubKey opens the key if it exists and otherwise creates the whole path, so
            ' this writes to new and existing keys alike.
            Using oRegKey As RegistryKey = oRegHive.CreateSubKey(pstrSubKey)
               ' The exception thrown here carries the key path in its message and goes through
               ' the same Catch, so with the flag False this failure is also silent.
               If IsNothing(oRegKey) Then Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
               ' The registry value kind follows the .NET type, e.g. Integer becomes DWORD and
               ' String becomes a string value.
               oRegKey.SetValue(pstrValueName, pValue)
               oRegKey.Close()
            End Using
            oRegHive.Close()
         End Using
      Catch ex As Exception
         ' With the flag False, a denied write, such as one to a machine-wide hive without
         ' elevation, is lost without any sign to the caller.
         If pbolThrowException Then
            Throw
         End If
      End Try
   End Sub
End Class
End Namespace
