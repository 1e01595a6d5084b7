' Reads and writes key=value entries in INI files. ReadIni scans the file line by line with a
' case-insensitive section and key match and returns "" whenever nothing is found, while WriteIni
' hands the write to the Win32 profile API.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows

Public Class IniFileReader
	''' <summary>
	''' ANSI variant of the Win32 call; its return value is nonzero on success.
	''' </summary>
	Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal pApplicationName As String, ByVal pKeyName As String, ByVal pString As String, ByVal pFileName As String) As Long

	Public Shared Function ReadIni(ByVal fileName As String, ByVal application As String, ByVal key As String) As String
		Dim sr As StreamReader = Nothing
		Dim str As String = ""

		Try
			sr = New StreamReader(fileName, System.Text.Encoding.Default)


			Dim line As String = sr.ReadLine
			While Not (line Is Nothing)
				If line.ToUpper() = "[" + application.ToUpper() + "]" Then
					line = sr.ReadLine
					While Not (line Is Nothing)
						' Needs at least one character after '=', so "Key=" with an empty value is
						' skipped, and a space before '=' prevents a match.
						If line.Length > key.Length + 1 AndAlso line.Substring(0, key.Length + 1).ToUpper() = key.ToUpper() + "=" Then
							' Returns everything after the first '=' untrimmed.
							str = line.Substring(line.IndexOf("=") + 1)
							Return str
						End If
						line = sr.ReadLine
						' A line starting with '[' ends the section, so a key found only in a
						' later section is not returned.
						If line IsNot Nothing AndAlso line.Length > 0 AndAlso line.ToUpper().Substring(0, 1) = "[" Then
							Exit While
						End If
					End While
					Return str
				End If
				line = sr.ReadLine
			End While

		Catch ex As FileNotFoundException
		Catch ex As Exception
			MessageBox.Show("Fehler: " + ex.Message + " in Appsettings.REadIni()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
		Finally
			' sr is Nothing when the StreamReader constructor threw, so Close is guarded.
			Try
				sr.Close()
			Catch ex As Exception
			End Try
		End Try
		Return str
	End Function

	Public Shared Function WriteIni(ByVal filename As String, ByVal application As String, ByVal key As String, ByVal value As String) As Boolean

		Try
			' The mask keeps only the low 32 bits of the Long declared as the return value before
			' testing for zero.
			If (WritePrivateProfileString(application, key, value, filename) And &HFFFFFFFFL) = 0 Then
				Return False
			End If

		Catch ex As Exception
			Return False
		End Try
		Return True
	End Function

End Class
