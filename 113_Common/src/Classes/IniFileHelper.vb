Namespace Classes


''' <summary>
''' Klasse zum Auslesen von Parametern aus INI-Dateien und zum Schreiben von Parametern in INI-Dateien.
''' </summary>
Public Class IniFileHelper

    ''' <summary>
    ''' Schreibt in eine INI-Datei.
    ''' </summary>
    ''' <param name="lpApplicationName">Abschnitt.</param>
    ''' <param name="lpString">Inhalt des Abschnitts.</param>
    ''' <param name="lpFileName">INI-Datei.</param>
    ''' <returns>Wert ungleich 0, wenn erfolgreich.</returns>
    Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpApplicationName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Liest aus einer INI-Datei.
    ''' </summary>
    ''' <param name="lpApplicationName">Abschnitt.</param>
    ''' <param name="lpKeyName">Schlüssel.</param>
    ''' <param name="lpDefault">Standard-Eintrag.</param>
    ''' <param name="lpReturnedString">Zurückzugebender String.</param>
    ''' <param name="nSize">Maximale Anzahl zu lesender Zeichen.</param>
    ''' <param name="lpFileName">INI-Datei.</param>
    ''' <returns>Anzahl gelesener Zeichen.</returns>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Schreibt in eine INI-Datei.
    ''' </summary>
    ''' <param name="lpApplicationName">Abschnitt.</param>
    ''' <param name="lpKeyName">Schlüssel.</param>
    ''' <param name="lpString">Wert.</param>
    ''' <param name="lpFileName">INI-Datei.</param>
    ''' <returns>Wert ungleich 0, wenn erfolgreich.</returns>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Leert einen Abschnitt einer INI-Datei.
    ''' </summary>
    ''' <param name="pstrApplikation">Abschnitt.</param>
    ''' <param name="pstrDatei">INI-Datei.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function ClearSection(ByRef pstrApplikation As String, ByRef pstrDatei As String) As Boolean
        Dim bolOut As Boolean = False

        Try
            ' An empty string as section content replaces all keys of the section with nothing. A
            ' nonzero API result means success, and any exception leaves False.
            Dim i As Integer = WritePrivateProfileSection(pstrApplikation, "", pstrDatei)
            bolOut = i <> 0

        Catch ex As Exception
            Exit Try

        End Try

        Return bolOut
    End Function

    ''' <summary>
    ''' Liest einen Parameter aus einer INI-Datei aus.
    ''' </summary>
    ''' <param name="pstrApplikation">Abschnitt.</param>
    ''' <param name="pstrSchluessel">Schlüssel.</param>
    ''' <param name="pstrDefaultText">Standard-Eintrag.</param>
    ''' <param name="pstrDatei">INI-Datei.</param>
    ''' <returns>Gelesener Eintrag.</returns>
    Public Shared Function ReadFromIni(ByRef pstrApplikation As String, ByRef pstrSchluessel As String, ByRef pstrDefaultText As String, ByRef pstrDatei As String) As String
        Dim lngReturn As Integer
        ' The buffer holds 512 characters, and nSize includes the terminating null. Values longer
        ' than 511 characters therefore come back cut, and Left keeps only the count the API
        ' reports.
        Dim strRueckgabeWert As String = Space(512)
        ' The default is also the result for a missing key, because the API copies lpDefault into
        ' the buffer in that case.
        Dim strEintrag As String = pstrDefaultText

        Try

            ' Without the file, the default is returned directly and the API is not called.
            If System.IO.File.Exists(pstrDatei) = False Then
                Exit Try
            End If

            'Eintrag lesen:
            lngReturn = GetPrivateProfileString(pstrApplikation, pstrSchluessel, pstrDefaultText, strRueckgabeWert, 512, pstrDatei)
            'Eintrag zuweisen:
            strEintrag = Left(strRueckgabeWert, lngReturn)

        Catch ex As Exception
            ' After an exception, strEintrag still holds the default.
            Exit Try

        End Try

        Return strEintrag
    End Function

    ''' <summary>
    ''' Schreibt einen Parameter in eine INI-Datei.
    ''' </summary>
    ''' <param name="pstrApplikation">Abschnitt.</param>
    ''' <param name="pstrSchluessel">Schlüssel.</param>
    ''' <param name="pstrEintrag">Eintrag.</param>
    ''' <param name="pstrDatei">INI-Datei.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function WriteToIni(ByRef pstrApplikation As String, ByRef pstrSchluessel As String, ByRef pstrEintrag As String, ByRef pstrDatei As String) As Boolean
        Dim bolOut As Boolean = False

        Try
            ' The A variants convert strings to the system ANSI code page, so characters outside
            ' it are not stored as given. WritePrivateProfileString creates a missing file. A
            ' Nothing key removes the whole section, and a Nothing value removes the key.
            Dim i As Integer = WritePrivateProfileString(pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)
            bolOut = i <> 0

        Catch ex As Exception

        End Try

        Return bolOut
    End Function

End Class


End Namespace
