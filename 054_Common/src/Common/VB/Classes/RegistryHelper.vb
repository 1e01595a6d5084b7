' Wraps Microsoft.Win32 registry access for deleting keys, deleting values, reading values and
' writing values. Each operation has a 32-bit and a 64-bit public variant that only picks the
' RegistryView and forwards to one private worker. Every worker opens the hive's base key for that
' view and works on the subkey inside Using blocks. It catches every exception and rethrows it
' only when the caller passes True for the throw flag. By default failures are silent: deletes do
' nothing, reads return Nothing and writes are skipped.
Option Explicit On
Option Strict On

Imports Microsoft.Win32

Namespace Common.VB.Classes
Public Class RegistryHelper

	''' <summary>
	''' Unlike the value methods, these key methods have no default for the throw flag, so callers
	''' must pass it.
	''' </summary>
	Public Shared Sub DelRegKey32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
		RegistryHelper.DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pbolThrowException)
	End Sub

	Public Shared Sub DelRegKey64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
		RegistryHelper.DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pbolThrowException)
	End Sub

	''' <summary>
	''' DeleteSubKey removes only a key without child keys; a key that has children raises
	''' InvalidOperationException, which reaches the caller only when the flag is True.
	''' </summary>
	Private Shared Sub DelRegKey(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)
		Try
			Using objRegBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				' Passing False makes a missing subkey no error, so deleting the same key twice is
				' harmless.
				objRegBase.DeleteSubKey(pstrSubKey, False)
				objRegBase.Close()
			End Using

		Catch ex As Exception
			' Throw without an argument rethrows the caught exception with its original stack
			' trace.
			If pbolThrowException Then Throw
		End Try
	End Sub

	Public Shared Sub DelRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False)
		RegistryHelper.DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
	End Sub

	Public Shared Sub DelRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False)
		RegistryHelper.DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
	End Sub

	Private Shared Sub DelRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pbolThrowException As Boolean)
		Try
			Using objRegBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				' The subkey is opened writable because DeleteValue needs write access; a
				' read-only handle would make it throw UnauthorizedAccessException.
				Using objRegKey As RegistryKey = objRegBase.OpenSubKey(pstrSubKey, True)
					' A missing subkey yields Nothing. Exit Try leaves both Using blocks, which
					' still dispose their keys, and the method ends quietly even when the throw
					' flag is set.
					If IsNothing(objRegKey) Then Exit Try

					' False again treats a missing value as already deleted.
					objRegKey.DeleteValue(pstrValueName, False)
					objRegKey.Close()
				End Using
				objRegBase.Close()
			End Using

		Catch ex As Exception
			If pbolThrowException Then Throw
		End Try
	End Sub

	Public Shared Function GetRegString32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As String
		Dim strReturn As String = RegistryHelper.GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
		Return strReturn
	End Function

	Public Shared Function GetRegString64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As String
		Dim strReturn As String = RegistryHelper.GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
		Return strReturn
	End Function

	''' <summary>
	''' Builds on GetRegValue with the same flag, so read errors are handled there. Non-string data
	''' is converted with ToString: a DWORD of 5 comes back as "5". A missing value gives Nothing.
	''' </summary>
	Private Shared Function GetRegString(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pbolThrowException As Boolean) As String
		Dim strReturn As String = Nothing
		Try
			Dim objValue As Object = RegistryHelper.GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
			If Not IsNothing(objValue) Then strReturn = objValue.ToString()

		Catch ex As Exception
			If pbolThrowException Then Throw
		End Try
		Return strReturn
	End Function

	Public Shared Function GetRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As Object
		Dim objReturn As Object = RegistryHelper.GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
		Return objReturn
	End Function

	Public Shared Function GetRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False) As Object
		Dim objReturn As Object = RegistryHelper.GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
		Return objReturn
	End Function

	''' <summary>
	''' Returns the raw object from GetValue, whose .NET type follows the registry type, such as
	''' String, Integer or Byte array. It returns Nothing when the subkey or the value is missing or
	''' when an error is swallowed.
	''' </summary>
	Private Shared Function GetRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pbolThrowException As Boolean) As Object
		Dim objReturn As Object = Nothing
		Try
			Using objRegBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				' Opened read-only, so reading needs no write permission on the key.
				Using objRegKey As RegistryKey = objRegBase.OpenSubKey(pstrSubKey)
					If IsNothing(objRegKey) Then Exit Try

					Dim objRegVal As Object = objRegKey.GetValue(pstrValueName)
					If Not IsNothing(objRegVal) Then objReturn = objRegVal
					objRegKey.Close()
				End Using
				objRegBase.Close()
			End Using

		Catch ex As Exception
			If pbolThrowException Then Throw
		End Try
		Return objReturn
	End Function

	Public Shared Sub SetRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pValue As Object, Optional ByVal pbolThrowException As Boolean = False)
		RegistryHelper.SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
	End Sub

	Public Shared Sub SetRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pValue As Object, Optional ByVal pbolThrowException As Boolean = False)
		RegistryHelper.SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
	End Sub

	''' <summary>
	''' CreateSubKey opens the key if it exists and creates the whole path if not, always writable,
	''' so one call covers both the first write and an update.
	''' </summary>
	Private Shared Sub SetRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String, ByVal pstrValueName As String, ByVal pValue As Object, ByVal pbolThrowException As Boolean)
		Try
			Using objRegBase As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				Using objRegKey As RegistryKey = objRegBase.CreateSubKey(pstrSubKey)
					If IsNothing(objRegKey) Then
						' The surrounding Catch catches this exception, so it reaches the caller
						' only when the flag is True.
						Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
					End If
					' SetValue infers the registry type from the .NET type of pValue: Integer
					' becomes a DWORD, String a REG_SZ and a Byte array binary data.
					objRegKey.SetValue(pstrValueName, pValue)
					objRegKey.Close()
				End Using
				objRegBase.Close()
			End Using

		Catch ex As Exception
			If pbolThrowException Then Throw
		End Try
	End Sub

End Class
End Namespace
