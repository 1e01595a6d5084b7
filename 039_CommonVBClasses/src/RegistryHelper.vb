Imports evrilix.Reporting
Imports Common.VB
Imports Microsoft.Win32       ' Wird für die Registry benötigt

''' <summary>
''' Shared wrappers around RegistryKey. Every member opens the base key with an explicit
''' RegistryView, so the chosen 32- or 64-bit view applies whatever the bitness of the running
''' process. When pbolThrowException is False, errors are swallowed and callers only see Nothing
''' or no effect.
''' </summary>
Public Class RegistryHelper

''' <summary>
''' Löschen eines (32-Bit) Registry-Keys.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Keys, welcher gelöscht werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Sub DelRegKey32(ByVal penuRegHive As RegistryHive,
					  ByVal pstrSubKey As String,
					  ByVal pbolThrowException As Boolean)
DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)
End Sub

''' <summary>
''' Löschen eines (64-Bit) Registry-Keys.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Keys, welcher gelöscht werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Sub DelRegKey64(ByVal penuRegHive As RegistryHive,
					  ByVal pstrSubKey As String,
					  ByVal pbolThrowException As Boolean)
DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)
End Sub

''' <summary>
''' Löschen eines Registry-Keys.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="penuRegView">Registry-Ansichtsmodus (32 / 64 Bit).</param>
''' <param name="pstrSubKey">Voller Name des Keys, welcher gelöscht werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Private Shared Sub DelRegKey(ByVal penuRegHive As RegistryHive,
					 ByVal penuRegView As RegistryView,
					 ByVal pstrSubKey As String,
					 ByVal pbolThrowException As Boolean)
Try
Using objRegKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
	' False makes a missing key a no-op. A key that still has subkeys makes
	' DeleteSubKey throw, so only leaf keys can be removed this way.
	objRegKey.DeleteSubKey(pstrSubKey, False)
	objRegKey.Close()
End Using

Catch ex As Exception
If pbolThrowException Then
	' A bare Throw keeps the original stack trace.
	Throw
End If
End Try
End Sub

''' <summary>
''' Löschen eines (32-Bit) Registry-Wertes.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu löschenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelöscht werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Sub DelRegValue32(ByVal penuRegHive As RegistryHive,
						ByVal pstrSubKey As String,
						ByVal pstrValueName As String,
						Optional ByVal pbolThrowException As Boolean = False)
DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
End Sub

''' <summary>
''' Löschen eines (64-Bit) Registry-Wertes.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu löschenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelöscht werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Sub DelRegValue64(ByVal penuRegHive As RegistryHive,
						ByVal pstrSubKey As String,
						ByVal pstrValueName As String,
						Optional ByVal pbolThrowException As Boolean = False)
DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
End Sub

''' <summary>
''' Löschen eines Registry-Wertes.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="penuRegView">Registry-Ansichtsmodus (32 / 64 Bit).</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu löschenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelöscht werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Private Shared Sub DelRegValue(ByVal penuRegHive As RegistryHive,
					   ByVal penuRegView As RegistryView,
					   ByVal pstrSubKey As String,
					   ByVal pstrValueName As String,
					   ByVal pbolThrowException As Boolean)
Try
Using objRegKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
	' Opened writable because DeleteValue needs write access. A missing subkey
	' yields Nothing: there is nothing to delete.
	Using objSubKey As RegistryKey = objRegKey.OpenSubKey(pstrSubKey, True)
		If IsNothing(objSubKey) Then Exit Try
		' False makes a missing value a no-op.
		objSubKey.DeleteValue(pstrValueName, False)
		objSubKey.Close()
	End Using
	objRegKey.Close()
End Using

Catch ex As Exception
If pbolThrowException Then
	Throw
End If
End Try
End Sub

''' <summary>
''' Lesen eines (32-Bit) Registry-Wertes als String.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu lesenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelesen werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Function GetRegString32(ByVal penuRegHive As RegistryHive,
							  ByVal pstrSubKey As String,
							  ByVal pstrValueName As String,
							  Optional ByVal pbolThrowException As Boolean = False) As String
Dim pstrValue As String = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
Return pstrValue
End Function

''' <summary>
''' Lesen eines (64-Bit) Registry-Wertes als String.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu lesenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelesen werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Function GetRegString64(ByVal penuRegHive As RegistryHive,
							  ByVal pstrSubKey As String,
							  ByVal pstrValueName As String,
							  Optional ByVal pbolThrowException As Boolean = False) As String
Dim pstrValue As String = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
Return pstrValue
End Function

''' <summary>
''' Lesen eines Registry-Wertes als String.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="penuRegView">Registry-Ansichtsmodus (32 / 64 Bit).</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu lesenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelesen werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Private Shared Function GetRegString(ByVal penuRegHive As RegistryHive,
							 ByVal penuRegView As RegistryView,
							 ByVal pstrSubKey As String,
							 ByVal pstrValueName As String,
							 ByVal pbolThrowException As Boolean) As String
' Stays Nothing for a missing key, a missing value or a swallowed error.
Dim strResult As String = Nothing
Try
Dim objValue As Object = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)
If Not IsNothing(objValue) Then
	' Non-string values are converted with ToString: a DWORD of 5 yields "5",
	' while a multi-string value yields the type name "System.String[]".
	strResult = objValue.ToString
End If

Catch ex As Exception
' GetRegValue already applies the same flag, so this Catch only sees what it
' rethrew or what ToString raised.
If pbolThrowException Then
	Throw
End If
End Try
Return strResult
End Function

''' <summary>
''' Lesen eines (32-Bit) Registry-Wertes als Object.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu lesenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelesen werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Function GetRegValue32(ByVal penuRegHive As RegistryHive,
							 ByVal pstrSubKey As String,
							 ByVal pstrValueName As String,
							 Optional ByVal pbolThrowException As Boolean = False) As Object
Dim pobjValue As Object = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
Return pobjValue
End Function

''' <summary>
''' Lesen eines (64-Bit) Registry-Wertes als Object.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu lesenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelesen werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Function GetRegValue64(ByVal penuRegHive As RegistryHive,
							 ByVal pstrSubKey As String,
							 ByVal pstrValueName As String,
							 Optional ByVal pbolThrowException As Boolean = False) As Object
Dim pobjValue As Object = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
Return pobjValue
End Function

''' <summary>
''' Lesen eines Registry-Wertes als Object.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="penuRegView">Registry-Ansichtsmodus (32 / 64 Bit).</param>
''' <param name="pstrSubKey">Voller Name des Schlüssels, welcher den zu lesenden Wert enthält.</param>
''' <param name="pstrValueName">Name des Wertes, welcher gelesen werden soll.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Private Shared Function GetRegValue(ByVal penuRegHive As RegistryHive,
							ByVal penuRegView As RegistryView,
							ByVal pstrSubKey As String,
							ByVal pstrValueName As String,
							ByVal pbolThrowException As Boolean) As Object
Dim objValue As Object = Nothing
Try
Using objRegKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
	' Without a second argument the subkey opens read-only, which is enough for
	' reading.
	Using objSubKey As RegistryKey = objRegKey.OpenSubKey(pstrSubKey)
		If IsNothing(objSubKey) Then
			' Leaves with the function's default return value, Nothing. The Using
			' blocks still dispose both keys.
			Exit Function
		End If

		' GetValue returns Nothing when the value does not exist. Expandable
		' strings come back with environment variables already expanded.
		Dim objTemp As Object = objSubKey.GetValue(pstrValueName)
		If Not IsNothing(objTemp) Then
			objValue = objTemp
		End If

		objSubKey.Close()
	End Using
	objRegKey.Close()
End Using

Catch ex As Exception
If pbolThrowException Then
	Throw
End If
End Try
Return objValue
End Function

''' <summary>
''' Anlegen/Setzen eines (32-Bit) Registry-Wertes.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Keys, in welchem der Toot-Key enthalten sein soll.</param>
''' <param name="pstrValueName">Name des zu setzenden Wertes.</param>
''' <param name="pValue">Zu setzender Wert.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Sub SetRegValue32(ByVal penuRegHive As RegistryHive,
						ByVal pstrSubKey As String,
						ByVal pstrValueName As String,
						ByVal pValue As Object,
						Optional ByVal pbolThrowException As Boolean = False)
SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)
End Sub

''' <summary>
''' Anlegen/Setzen eines (64-Bit) Registry-Wertes.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="pstrSubKey">Voller Name des Keys, in welchem der Toot-Key enthalten sein soll.</param>
''' <param name="pstrValueName">Name des zu setzenden Wertes.</param>
''' <param name="pValue">Zu setzender Wert.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Public Shared Sub SetRegValue64(ByVal penuRegHive As RegistryHive,
						ByVal pstrSubKey As String,
						ByVal pstrValueName As String,
						ByVal pValue As Object,
						Optional ByVal pbolThrowException As Boolean = False)
SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)
End Sub

''' <summary>
''' Anlegen/Setzen eines Registry-Wertes.
''' </summary>
''' <param name="penuRegHive">Hauptschlüssel.</param>
''' <param name="penuRegView">Registry-Ansichtsmodus (32 / 64 Bit).</param>
''' <param name="pstrSubKey">Voller Name des Keys, in welchem der Toot-Key enthalten sein soll.</param>
''' <param name="pstrValueName">Name des Wertes, welcher angelegt/gesetzt werden soll.</param>
''' <param name="pValue">Zu setzender Wert.</param>
''' <param name="pbolThrowException">Boolescher Indikator ob bei einem Fehler eine Exception geworfen werden soll.</param>
''' <remarks></remarks>
Private Shared Sub SetRegValue(ByVal penuRegHive As RegistryHive,
					   ByVal penuRegView As RegistryView,
					   ByVal pstrSubKey As String,
					   ByVal pstrValueName As String,
					   ByVal pValue As Object,
					   ByVal pbolThrowException As Boolean)
Try
Using objRegKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)
	' CreateSubKey opens the key if it exists and otherwise creates it, including
	' any missing intermediate keys, and returns it writable.
	Using objSubKey As RegistryKey = objRegKey.CreateSubKey(pstrSubKey)
		If IsNothing(objSubKey) Then
			' Caught by the Catch below like any other error, so it only escapes
			' when pbolThrowException is True.
			Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
		End If

		' The registry kind follows the runtime type of pValue. Integer becomes
		' DWORD, String() becomes a multi-string, and Byte() becomes binary. Other
		' arrays throw. Remaining types such as Long are stored as their text, so
		' 5L is written as the string "5". A Nothing value throws.
		objSubKey.SetValue(pstrValueName, pValue)

		objSubKey.Close()
	End Using
	objRegKey.Close()
End Using

Catch ex As Exception
If pbolThrowException Then
	Throw
End If
End Try
End Sub

End Class
