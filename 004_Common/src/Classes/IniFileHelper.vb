' Reads and writes INI-file values and whole sections through the ANSI profile functions of
' kernel32. Each public method logs a description of its call at Verbose through Logging.Logger
' and then calls the API inside a Try. On an exception it logs the same description with
' ErrorHelper.GetErrMsg at Warning and returns a neutral result: False, the default text or an
' empty dictionary. The read methods return that neutral result without calling the API when the
' file does not exist, while the write methods pass the path straight to the API.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Classes

    Public Class IniFileHelper

#Region "API-Methoden"

        ''' <summary>
        ''' Strings passed ByVal to a Declare function are marshaled as ANSI buffers that the API
        ''' can write into and that are copied back, which is why the read methods pass a String of
        ''' spaces whose length matches nSize.
        ''' </summary>
        Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpApplicationName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpApplicationName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

#End Region

#Region "Methoden"

        ''' <summary>
        ''' Passes an empty section body, so the API replaces the section's key=value lines with
        ''' nothing. Returns True on a nonzero API result, and False on zero or an exception.
        ''' </summary>
        Public Shared Function ClearSection(pstrApplikation As String, pstrDatei As String) As Boolean
            Dim intret As Integer

            'Loggen
            Dim strLogInfo As String

            strLogInfo = String.Format("IniFileHelper.ClearSection(""{0}"", ""{1}"")", pstrApplikation, pstrDatei)
            Logging.Logger.WriteEntry(strLogInfo, TraceEventType.Verbose, "")

            Try
                Dim strKeyValue As String = ""

                'Key löschen
                intret = WritePrivateProfileSection(pstrApplikation, strKeyValue, pstrDatei)

                Return intret <> 0
            Catch ex As Exception
                Logging.Logger.WriteEntry(strLogInfo & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' The API copies at most 511 characters plus a terminating null into the 512-character
        ''' buffer and returns the count copied, so longer values come back cut off. A missing key
        ''' makes the API copy pstrDefaultText, so the default is returned then too.
        ''' </summary>
        Public Shared Function ReadFromIni(pstrApplikation As String, pstrSchluessel As String, pstrDefaultText As String, pstrDatei As String) As String
            Dim intSize As Integer
            Dim strData As String
            Dim strBuf As String

            'Loggen
            Const STR_LOGINFO As String = "IniFileHelper.ReadFromIni(""{0}"", ""{1}"", ""{2}"", ""{3}"")"

            Dim strLogInfo As String

            strLogInfo = String.Format(STR_LOGINFO, pstrApplikation, pstrSchluessel, pstrDefaultText, pstrDatei)
            Logging.Logger.WriteEntry(strLogInfo, TraceEventType.Verbose, "")

            strBuf = Space$(512)
            Try
                If Not File.Exists(pstrDatei) Then Return pstrDefaultText
                intSize = GetPrivateProfileString(pstrApplikation, pstrSchluessel, pstrDefaultText, strBuf, 512, pstrDatei)
                ' Left$ drops the space padding: a stored value "abc" gives intSize 3, so strData
                ' is "abc" rather than the whole 512-character buffer.
                strData = Left$(strBuf, intSize)
            Catch ex As Exception
                Logging.Logger.WriteEntry(strLogInfo & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
                strData = pstrDefaultText
            End Try
            Return strData
        End Function

        ''' <summary>
        ''' Returns the key=value pairs of one section, or an empty dictionary when the file is
        ''' missing, the section is empty or an exception occurs. The default string comparer is
        ''' used, so keys differing only in case stay separate.
        ''' </summary>
        Public Shared Function ReadSection(pstrApplikation As String, pstrDatei As String) As Dictionary(Of String, String)
            'Loggen
            Const STR_LOGINFO As String = "IniFileHelper.ReadSection(""{0}"", ""{1}"")"

            Dim strLogInfo As String

            strLogInfo = String.Format(STR_LOGINFO, pstrApplikation, pstrDatei)
            Logging.Logger.WriteEntry(strLogInfo, TraceEventType.Verbose, "")

            Dim intret As Integer
            Dim strKeyReturn As String
            Dim strKeyName As String
            Dim pos As Integer
            Dim lstKeys As String()
            Dim dictResult As Dictionary(Of String, String)

            Try
                intret = 0
                strKeyReturn = Space$(32767)
                dictResult = New Dictionary(Of String, String)

                'Section auslesen
                If Not File.Exists(pstrDatei) Then Return dictResult
                ' The API fills the buffer with entries separated by null characters and returns
                ' their length without the final terminator; a section larger than the buffer
                ' comes back truncated.
                intret = GetPrivateProfileSection(pstrApplikation, strKeyReturn, 32767, pstrDatei)

                'Ergebnis in einzelne Key=Value-Zeilen zerlegen und ins Dictionary übernehmen
                strKeyName = Left$(strKeyReturn, intret)
                ' A trailing separator leaves an empty last piece; it has no "=" and is dropped by
                ' the check below.
                lstKeys = strKeyName.Split(ControlChars.NullChar)

                For Each strkey As String In lstKeys
                    pos = strkey.IndexOf("=")
                    ' IndexOf is 0-based and Mid is 1-based, so pos + 2 starts right after "=".
                    ' Example: "Timeout=30" gives pos 7, key "Timeout" and value "30". Entries
                    ' without "=" are skipped. A repeated key keeps its first value, as
                    ' GetPrivateProfileString does.
                    If pos >= 0 AndAlso Not dictResult.ContainsKey(Left(strkey, pos)) Then dictResult.Add(Left(strkey, pos), Mid(strkey, pos + 2))
                Next

                'Resultat
                Return dictResult
            Catch ex As Exception
                Logging.Logger.WriteEntry(strLogInfo & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
                Return New Dictionary(Of String, String)
            End Try
        End Function

        ''' <summary>
        ''' Replaces the whole section with the given pairs, so keys missing from the dictionary
        ''' disappear from the section. The dictionary text built next is used only for the log
        ''' line.
        ''' </summary>
        Public Shared Function WriteSection(pstrApplikation As String, pdicSections As Dictionary(Of String, String), pstrDatei As String) As Boolean
            Dim intret As Integer

            'Dictionary in eine Komma getrennte Liste umwandeln
            Dim strDictionary As String = "{" & If(IsNothing(pdicSections), "Nothing", String.Join(", ", pdicSections.ToArray().Select(Function(kvp) "{""" & kvp.Key & """, """ & kvp.Value & """}"))) & "}"

            'Loggen
            Const STR_LOGINFO As String = "IniFileHelper.WriteSection(""{0}"", {1}, ""{2}"")"

            Dim strLogInfo As String

            strLogInfo = String.Format(STR_LOGINFO, pstrApplikation, strDictionary, pstrDatei)
            Logging.Logger.WriteEntry(strLogInfo, TraceEventType.Verbose, "")

            ' Validation sits after logging so a Nothing dictionary is still recorded. The block
            ' then joins entries with null characters and appends one more: {A:1, B:2} becomes
            ' "A=1", null, "B=2", null, and the marshaled string's own terminator supplies the
            ' second null that ends the block.
            Try
                'Validieren
                If IsNothing(pdicSections) Then Return False

                'Section als String aufbereiten - Key=Value-Paare getrennt durch NullCharacter mit zusätzlichem NullCharacter an Ende
                Dim strKeyValue As String = String.Join(ControlChars.NullChar, pdicSections.Select(Function(kvp) kvp.Key & "=" & kvp.Value)) & ControlChars.NullChar

                'Schreiben
                intret = WritePrivateProfileSection(pstrApplikation, strKeyValue, pstrDatei)
                Return intret <> 0
            Catch ex As Exception
                Logging.Logger.WriteEntry(strLogInfo & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes one key into a section. Key and value are passed unchanged, so a Nothing value or
        ''' key reaches the API as a null pointer, which the profile functions treat as deleting the
        ''' key or the whole section.
        ''' </summary>
        Public Shared Function WriteToIni(pstrApplikation As String, pstrSchluessel As String, pstrEintrag As String, pstrDatei As String) As Boolean
            Dim intret As Integer

            'Loggen
            Const STR_LOGINFO As String = "IniFileHelper.WriteToIni(""{0}"", ""{1}"", ""{2}"", ""{3}"")"

            Dim strLogInfo As String

            strLogInfo = String.Format(STR_LOGINFO, pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)
            Logging.Logger.WriteEntry(strLogInfo, TraceEventType.Verbose, "")

            Try
                intret = WritePrivateProfileString(pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)
                Return intret <> 0
            Catch ex As Exception
                Logging.Logger.WriteEntry(strLogInfo & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
                Return False
            End Try
        End Function

#End Region

    End Class

End Namespace
