Imports Microsoft.Win32

Namespace Classes
''' <summary>
''' Shared helpers for reading, writing and deleting registry values. Each public method fixes the
''' 32-bit or 64-bit view and delegates. Errors are swallowed unless pbolThrowException is True.
''' </summary>
Public Class RegistryHelper

#Region "Public Methods"


	''' <summary>
	''' Delete a Registry key (32-bit-view)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Subkey-Path</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Sub DelRegKey32(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
		DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
	End Sub

	''' <summary>
	''' Delete a Registry key (64-bit-view)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Subkey-Path</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Sub DelRegKey64(penuRegHive As RegistryHive, pstrSubKey As String, pbolThrowException As Boolean)
		DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
	End Sub

	''' <summary>
	''' Delete a Registry key
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="penuRegView">RegistryView</param>
	''' <param name="pstrSubKey">Subkey-Path</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Private Shared Sub DelRegKey(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pbolThrowException As Boolean)
		Try
			Using rootKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				' False means a missing subkey is not an error. DeleteSubKey still fails if the
				' key has subkeys of its own.
				rootKey.DeleteSubKey(pstrSubKey, False)
				rootKey.Close()
			End Using
		Catch ex As Exception
			' With the flag False the caller gets no sign that the delete failed.
			If pbolThrowException Then Throw
		End Try
	End Sub

	''' <summary>
	''' Delete a Registry Value (32 bit)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Value to be deleted</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Sub DelRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
		DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
	End Sub

	''' <summary>
	''' Delete a Registry Value (64 bit)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Value to be deleted</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Sub DelRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False)
		DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
	End Sub

	''' <summary>
	''' Delete a Registry Value
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="penuRegView">RegistryView</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Value to be deleted</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Private Shared Sub DelRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean)
		Try
			Using rootKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				' Opened writable because DeleteValue needs write access.
				Using sub2Key As RegistryKey = rootKey.OpenSubKey(pstrSubKey, True)
					If IsNothing(sub2Key) Then
						Exit Try
					End If
					' False means a missing value is not an error.
					sub2Key.DeleteValue(pstrValueName, False)
					sub2Key.Close()
				End Using
				rootKey.Close()
			End Using
		Catch ex As Exception
			' Without the flag, failures are silent and the value stays in place.
			If pbolThrowException Then Throw
		End Try
	End Sub

	''' <summary>
	''' Get a string value from the Registry (32-bit view)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Registry Value to be read</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Function GetRegString32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
		' Returns Nothing if the key or value is missing, or an error was swallowed.
		Dim strRetVal As String = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
		Return strRetVal
	End Function

	''' <summary>
	''' Get a string value from the Registry (64-bit view)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Registry Value to be read</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Function GetRegString64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As String
		Dim strRetVal As String = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
		Return strRetVal
	End Function


	''' <summary>
	''' Get a Value from the Registry in string format
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="penuRegView">RegistryView</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Registry Value to be read</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Private Shared Function GetRegString(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As String

		' Stays Nothing when the key or value is missing or an error is swallowed.
		Dim strRetVal As String = Nothing

		Try
			' The same flag is passed on, so with it set an inner error is rethrown here and then
			' again below.
			Dim varRegValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
			If Not IsNothing(varRegValue) Then
				' Non-string kinds become their ToString text. A DWORD of 42 gives "42", while a
				' REG_MULTI_SZ gives "System.String[]" rather than its contents.
				strRetVal = varRegValue.ToString()
			End If

		Catch ex As Exception
			If pbolThrowException Then Throw
		End Try

		Return strRetVal

	End Function


	''' <summary>
	''' Get a value from the Registry (32-bit-view). 
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Registry Value to be read</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Function GetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
		Dim varRetVal As Object = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
		Return varRetVal
	End Function

	''' <summary>
	''' Get a registry value (64-bit-view)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Registry Value to be read</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Function GetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, Optional pbolThrowException As Boolean = False) As Object
		Dim varRetVal As Object = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
		Return varRetVal
	End Function
#End Region

#Region "Private Methods"


	''' <summary>
	''' Get a value from the Registry
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="penuRegView">RegistryView</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Registry Value to be read</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Private Shared Function GetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pbolThrowException As Boolean) As Object

		Dim varRetVal As Object = Nothing

		Try
			Using rootKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				' Read-only open. OpenSubKey returns Nothing when the path does not exist.
				Using sub2Key As RegistryKey = rootKey.OpenSubKey(pstrSubKey)
					If IsNothing(sub2Key) Then
						' Exit Try still leaves through both Using blocks, so the keys are
						' disposed and Nothing is returned.
						Exit Try
					End If
					' GetValue returns Nothing for a missing value and expands REG_EXPAND_SZ by
					' default.
					Dim varTemp As Object = sub2Key.GetValue(pstrValueName)
					If Not IsNothing(varTemp) Then
						varRetVal = varTemp
					End If
					sub2Key.Close()
				End Using
				rootKey.Close()
			End Using

		Catch ex As Exception
			If pbolThrowException Then Throw
		End Try

		Return varRetVal

	End Function

	''' <summary>
	''' Set a Registry value (32-bit view)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Value to be set</param>
	''' <param name="pValue">Value to be set</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Sub SetRegValue32(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
		SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
	End Sub

	''' <summary>
	''' Set a Registry value (64-bit view)
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Value to be set</param>
	''' <param name="pValue">Value to be set</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Public Shared Sub SetRegValue64(penuRegHive As RegistryHive, pstrSubKey As String, pstrValueName As String, pValue As Object, Optional pbolThrowException As Boolean = False)
		SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
	End Sub

	''' <summary>
	''' Set a Registry value
	''' </summary>
	''' <param name="penuRegHive">RegistryHive</param>
	''' <param name="penuRegView">RegistryView</param>
	''' <param name="pstrSubKey">Sub-Key (path to Value)</param>
	''' <param name="pstrValueName">Name of Value to be set</param>
	''' <param name="pValue">Value to be set</param>
	''' <param name="pbolThrowException">Throw exception in case of error?</param>
	Private Shared Sub SetRegValue(penuRegHive As RegistryHive, penuRegView As RegistryView, pstrSubKey As String, pstrValueName As String, pValue As Object, pbolThrowException As Boolean)
		Try
			Using rootKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
				' CreateSubKey creates any missing part of the path, or opens the existing key
				' writable.
				Using sub2Key As RegistryKey = rootKey.CreateSubKey(pstrSubKey)
					If IsNothing(sub2Key) Then
						' This goes to the Catch below like any other failure, so it only reaches
						' the caller when pbolThrowException is True.
						Throw New Exception($"Registry-Key '{pstrSubKey}' konnte nicht erstellt werden.")
					End If
					' The registry kind is inferred from the .NET type. Integer becomes DWORD,
					' String becomes REG_SZ, String() becomes REG_MULTI_SZ and Byte() becomes
					' REG_BINARY. Other types are written as their ToString text.
					sub2Key.SetValue(pstrValueName, pValue)
					sub2Key.Close()
				End Using
				rootKey.Close()
			End Using
		Catch ex As Exception
			If pbolThrowException Then Throw
		End Try
	End Sub
#End Region

End Class
End Namespace
