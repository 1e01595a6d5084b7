Namespace Common.VB.Classes

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Klasse zum Vereinfachen der Registry-Zugriffe über
	''' Microsoft.Win32.RegistryKey.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Class RegistryHelper

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Löscht einen SubKey in Registry unter der 32-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pbolThrowException">true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen.</param>
		''' -----------------------------------------------------------------------------
		Public Shared Sub DelRegKey32(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
									  ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)

			' On 64-bit Windows, the 32-bit view of HKEY_LOCAL_MACHINE\Software is redirected to
			' the WOW6432Node branch. Here pbolThrowException is required, while the value
			' wrappers default it to False.
			DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pbolThrowException)

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Löscht einen SubKey in Registry unter der 64-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pbolThrowException">true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen.</param>
		''' -----------------------------------------------------------------------------
		Public Shared Sub DelRegKey64(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
									  ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)

			' On 32-bit Windows, a request for the 64-bit view returns the 32-bit view.
			DelRegKey(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pbolThrowException)

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Löscht einen SubKey in Registry unter der als Parameter angegebener Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="penuRegView">Die Registry-Ansicht.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pbolThrowException">true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen.</param>
		''' -----------------------------------------------------------------------------
		Private Shared Sub DelRegKey(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
									 ByVal penuRegView As Microsoft.Win32.RegistryView,
									 ByVal pstrSubKey As String, ByVal pbolThrowException As Boolean)

			Try

				Using objLocalRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

					' False means a missing subkey is not an error. A subkey that still has
					' subkeys throws InvalidOperationException, which is then governed by
					' pbolThrowException.
					objLocalRoot.DeleteSubKey(pstrSubKey, False)

					objLocalRoot.Close()
				End Using

			Catch ex As Exception
				' A bare Throw keeps the original stack trace.
				If pbolThrowException Then Throw
			End Try

		End Sub

		
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Löscht einen Wert in Registry unter der 32-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Ein Wert-Name.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' -----------------------------------------------------------------------------
		Public Shared Sub DelRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String,
										ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False)

			DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName,
						pbolThrowException)

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Löscht einen Wert in Registry unter der 64-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Ein Wert-Name.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' -----------------------------------------------------------------------------
		Public Shared Sub DelRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String,
										ByVal pstrValueName As String, Optional ByVal pbolThrowException As Boolean = False)

			DelRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName,
						pbolThrowException)

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Löscht einen Wert in Registry unter der als Parameter angegebener Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="penuRegView">Die Registry-Ansicht.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Ein Wert-Name.</param>
		''' <param name="pbolThrowException">true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen.</param>
		''' -----------------------------------------------------------------------------
		Private Shared Sub DelRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
									   ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String,
									   ByVal pstrValueName As String, ByVal pbolThrowException As Boolean)

			Try

				' The subkey is opened writable, as DeleteValue needs. A missing subkey gives
				' Nothing and, like a missing value, is not an error: there is nothing to delete.
				Using objLocalRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

					' Open your subkey
					Using objSubKey As Microsoft.Win32.RegistryKey = objLocalRoot.OpenSubKey(pstrSubKey, True)
						If IsNothing(objSubKey) Then Exit Try

						' Delete the value
						objSubKey.DeleteValue(pstrValueName, False)


						objSubKey.Close()
					End Using

					objLocalRoot.Close()
				End Using

			Catch ex As Exception
				If pbolThrowException Then Throw
			End Try

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Liest einen String-Wert aus der Registry unter der 32-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Der Name des Wertes, der in der Registry abgelegt wird.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' <returns>Der String-Wert, der in der Registry an dem angegebenen Pfad mit dem 
		''' angegebenen Namen gefunden wird. Rückgabe ist null, falls der Schlüssel
		''' und/oder der Wert noch nicht eingerichtet ist.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetRegString32(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
											  ByVal pstrSubKey As String, ByVal pstrValueName As String,
											  Optional ByVal pbolThrowException As Boolean = False) As [String]

			Return GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName,
								pbolThrowException)

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Liest einen String-Wert aus der Registry unter der 64-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Der Name des Wertes, der in der Registry abgelegt wird.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' <returns>Der String-Wert, der in der Registry an dem angegebenen Pfad mit dem 
		''' angegebenen Namen gefunden wird. Rückgabe ist null, falls der Schlüssel
		''' und/oder der Wert noch nicht eingerichtet ist.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetRegString64(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
											  ByVal pstrSubKey As String, ByVal pstrValueName As String,
											  Optional ByVal pbolThrowException As Boolean = False) As [String]

			Return GetRegString(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName,
								pbolThrowException)

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Liest einen Wert als String aus der Registry
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="penuRegView">Die Registry-Ansicht.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Der Name des Wertes, der in der Registry abgelegt wird.</param>
		''' <param name="pbolThrowException">true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen.</param>
		''' <returns>Der String-Wert, der in der Registry an dem angegebenen Pfad mit dem 
		''' angegebenen Namen gefunden wird. Rückgabe ist null, falls der Schlüssel
		''' und/oder der Wert noch nicht eingerichtet ist.</returns>
		''' -----------------------------------------------------------------------------
		Private Shared Function GetRegString(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
											 ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String,
											 ByVal pstrValueName As String,
											 ByVal pbolThrowException As Boolean) As [String]

			' Stays Nothing when the key or the value is missing. With pbolThrowException False it
			' also stays Nothing on any error.
			Dim strResult As [String] = Nothing
			Try

				Dim objValue As Object =  _
					GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)

				' ToString gives decimal text for DWORD and QWORD values. For multi-string and
				' binary values it gives only the type name, "System.String[]" or "System.Byte[]".
				If Not IsNothing(objValue) Then
					' String zurückschreiben
					strResult = objValue.ToString()
				End If

			Catch ex As Exception
				' pbolThrowException is also passed to GetRegValue, so with it False, errors are
				' already swallowed there.
				If pbolThrowException Then Throw
			End Try

			GetRegString = strResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Liest einen Wert aus der Registry unter der 32-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Der Name des Wertes, der in der Registry abgelegt wird.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' <returns>Der Objekt-Wert, der in der Registry an dem angegebenen Pfad mit dem 
		''' angegebenen Namen gefunden wird. Rückgabe ist null, falls der Schlüssel
		''' und/oder der Wert noch nicht eingerichtet ist.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
											 ByVal pstrSubKey As String, ByVal pstrValueName As String,
											 Optional ByVal pbolThrowException As Boolean = False) As [Object]

			Return GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName,
							   pbolThrowException)

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Liest einen Wert aus der Registry unter der 64-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Der Name des Wertes, der in der Registry abgelegt wird.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' <returns>Der Objekt-Wert, der in der Registry an dem angegebenen Pfad mit dem 
		''' angegebenen Namen gefunden wird. Rückgabe ist null, falls der Schlüssel
		''' und/oder der Wert noch nicht eingerichtet ist.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
											 ByVal pstrSubKey As String, ByVal pstrValueName As String,
											 Optional ByVal pbolThrowException As Boolean = False) As [Object]

			Return GetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName,
							   pbolThrowException)

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Liest einen Wert aus der Registry
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="penuRegView">Die Registry-Ansicht.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Der Name des Wertes, der in der Registry abgelegt wird.</param>
		''' <param name="pbolThrowException">true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen.</param>
		''' <returns>Der Objekt-Wert, der in der Registry an dem angegebenen Pfad mit dem 
		''' angegebenen Namen gefunden wird. Rückgabe ist null, falls der Schlüssel
		''' und/oder der Wert noch nicht eingerichtet ist.</returns>
		''' -----------------------------------------------------------------------------
		Private Shared Function GetRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
											ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String,
											ByVal pstrValueName As String, ByVal pbolThrowException As Boolean) As Object

			Dim objResult As [Object] = Nothing
			Try

				' The Using blocks release the base key and the subkey, also on the early Return.
				Using objLocalRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

					' -----
					' Öffnen Sie Ihr Unterschlüssel:
					Using objSubKey As Microsoft.Win32.RegistryKey = objLocalRoot.OpenSubKey(pstrSubKey)

						' A missing subkey is not an error. It returns Nothing even when
						' pbolThrowException is True.
						If (IsNothing(objSubKey)) Then Return Nothing

						' -----
						' Hole die geforderten Wert
						Dim objValue As Object = objSubKey.GetValue(pstrValueName)

						' GetValue returns Nothing for a missing value. REG_EXPAND_SZ values come
						' back with their environment variables expanded.
						If Not IsNothing(objValue) Then
							' Wert zurückgeben
							objResult = objValue
						End If

						objSubKey.Close()
					End Using

					objLocalRoot.Close()
				End Using

			Catch ex As Exception
				If pbolThrowException Then Throw
			End Try

			Return objResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Schreibt ein Wert in Registry unter der 32-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Ein Wert-Name.</param>
		''' <param name="pValue">Der Wert.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' -----------------------------------------------------------------------------
		Public Shared Sub SetRegValue32(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String,
										ByVal pstrValueName As String, ByVal pValue As Object,
										Optional ByVal pbolThrowException As Boolean = False)

			SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry32, pstrSubKey, pstrValueName, pValue,
						pbolThrowException)

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Schreibt ein Wert in Registry unter der 64-Bit-Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Ein Wert-Name.</param>
		''' <param name="pValue">Der Wert.</param>
		''' <param name="pbolThrowException">Optional: true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen. Der Vorgabewert 
		''' ist false.</param>
		''' -----------------------------------------------------------------------------
		Public Shared Sub SetRegValue64(ByVal penuRegHive As Microsoft.Win32.RegistryHive, ByVal pstrSubKey As String,
										ByVal pstrValueName As String, ByVal pValue As Object,
										Optional ByVal pbolThrowException As Boolean = False)

			SetRegValue(penuRegHive, Microsoft.Win32.RegistryView.Registry64, pstrSubKey, pstrValueName, pValue,
						pbolThrowException)

		End Sub

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Schreibt ein Wert in Registry unter der angegebenen Ansicht.
		''' </summary>
		''' <param name="penuRegHive">Eine der Hauptzweigen der Win-Registry.</param>
		''' <param name="penuRegView">Die Registry-Ansicht.</param>
		''' <param name="pstrSubKey">Ein Rgistry-Key.</param>
		''' <param name="pstrValueName">Ein Wert-Name.</param>
		''' <param name="pValue">Der Wert.</param>
		''' <param name="pbolThrowException">true - Wirft eine Exception im Fehlerfalle. 
		''' false - Es wird keine Exception geworfen.</param>
		''' -----------------------------------------------------------------------------
		Private Shared Sub SetRegValue(ByVal penuRegHive As Microsoft.Win32.RegistryHive,
									   ByVal penuRegView As Microsoft.Win32.RegistryView, ByVal pstrSubKey As String,
									   ByVal pstrValueName As String, ByVal pValue As Object,
									   ByVal pbolThrowException As Boolean)

			' CreateSubKey opens an existing subkey writable, or creates it along with any missing
			' parent keys. SetValue derives the value kind from pValue: Int32 becomes DWORD,
			' String becomes REG_SZ, String() becomes REG_MULTI_SZ and Byte() becomes REG_BINARY.
			' Any other type is stored as its string text.
			Try

				Using objLocalRoot As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

					' -----
					' Erstellen Sie Ihr Unterschlüssel:
					Using objSubKey As Microsoft.Win32.RegistryKey = objLocalRoot.CreateSubKey(pstrSubKey)

						' Nothing from CreateSubKey becomes an exception, so it follows the same
						' rethrow-or-swallow rule as other failures.
						If (IsNothing(objSubKey)) Then
							Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
						End If

						' -----
						' Setzen Sie den neuen Wert
						objSubKey.SetValue(pstrValueName, pValue)

						objSubKey.Close()
					End Using

					objLocalRoot.Close()
				End Using

			Catch ex As Exception
				' With pbolThrowException False, the default of the public wrappers, a failed
				' write leaves no trace. An example is UnauthorizedAccessException on
				' HKEY_LOCAL_MACHINE without rights. The caller cannot tell such a failure from
				' success.
				If pbolThrowException Then Throw
			End Try

		End Sub

	End Class
	
	

End Namespace
