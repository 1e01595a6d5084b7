Namespace Common.VB.Classes
''' <summary>
''' Helferklasse zum Lesen und Schreiben von ini-Dateien
''' </summary>
Public Class IniFileHelper
#Region "GetPrivateProfileSection"
  ''' <summary>
  ''' Diese Funktion gibt die Einträge eines Abschnitts, der durch den Namen des Abschnitts angegeben wird, in einem Puffer zurück.
  ''' </summary>
  ''' <param name="lpApplicationName">Name eines Abschnitts</param>
  ''' <param name="lpReturnedString">Pufferstring zum Empfang der angeforderten Abschnittsuntervariablen. Andernfalls handelt es sich um einen oder mehrere NULL-begrenzte Strings, die mit einem extra NULL abgeschlossen werden.</param>
  ''' <param name="nSize">Größe des Puffers</param>
  ''' <param name="lpFileName">Name Initialisierungsdatei; Bei Anwendung auf Windows NT: Ist dieser Parameter NULL, so wird die Datei WIN.INI verwendet.</param>
  ''' <returns>Die Anzahl der kopierten Zeichen ohne das abschließende Null-Zeichen; es sei denn, der Puffer ist zu klein, um alle Abschnittsinformationen zu enthalten. Im letzten Fall ist der zurückgegebene Wert nsize minus eins.</returns>
  Private Declare Ansi Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpApplicationName As String,
                                                                                                          ByVal lpReturnedString As String,
                                                                                                          ByVal nSize As Integer,
                                                                                                          ByVal lpFileName As String) As Integer
#End Region

#Region "GetPrivateProfileSectionNames"
  ''' <summary>
  ''' Diese Funktion wird aufgerufen, um die Liste der Abschnittsnamen einer Initialisierungsdatei zu erhalten.
  ''' </summary>
  ''' <param name="lpReturnedString">Pufferstring zum Empfang der angeforderten Abschnittsnamen. Andernfalls handelt es sich um einen oder mehrere NULL-begrenzte Strings, die mit einem extra NULL abgeschlossen werden.</param>
  ''' <param name="nSize">Größe des Puffers</param>
  ''' <param name="lpFileName">Name Initialisierungsdatei; Bei Anwendung auf Windows NT: Ist dieser Parameter NULL, so wird die Datei WIN.INI verwendet.</param>
  ''' <returns>Die Anzahl der kopierten Zeichen, ohne das abschließende Null-Zeichen; es sei denn, der Puffer ist zu klein, um alle Abschnittsnamen zu enthalten. Im letzten Fall ist der zurückgegebene Wert nsize minus um 2.</returns>
  Private Declare Ansi Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpReturnedString As String,
                                                                                                                    ByVal nSize As Integer,
                                                                                                                    ByVal lpFileName As String) As Integer
#End Region

#Region "GetPrivateProfileString"
  ''' <summary>
  ''' Diese Funktion ruft den Integerwert oder String-Wert ab, der dem angegebenen Schlüssel in der Datei Win.ini, Objects.ini oder einer anderen Initialisierungsdatei zugeordnet ist.
  ''' </summary>
  ''' <param name="lpApplicationName">Name des Abschnitts (z.B. "Applikations-String" bei einer geänderten Procyon-Datei) im Initialisierungsdatei</param>
  ''' <param name="lpKeyName">Name des Schlüssels (z.B. "Architekt") im gewünschten Abschnitt der Initialisierungsdatei </param>
  ''' <param name="lpDefault">Default-Wert (Bei Fehler, falls Datei nicht gefunden, wird Default-Wert zugewiesen)</param>
  ''' <param name="lpReturnedString">Pufferstring zum Empfang der angeforderten Abschnittsuntervariablen </param>
  ''' <param name="nSize">Größe des Puffers </param>
  ''' <param name="lpFileName">Name Initialisierungsdatei; Bei Anwendung auf Windows NT: Ist dieser Parameter NULL, so wird die Datei WIN.INI verwendet.</param>
  ''' <returns>Die Anzahl der kopierten Zeichen, ohne das abschließende Nullzeichen</returns>
  Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String,
                                                                                                        ByVal lpKeyName As String,
                                                                                                        ByVal lpDefault As String,
                                                                                                        ByVal lpReturnedString As String,
                                                                                                        ByVal nSize As Integer,
                                                                                                        ByVal lpFileName As String) As Integer
#End Region

#Region "WritePrivateProfileSection"
  ''' <summary>
  ''' Diese Funktion schreibt eine neue Zeichenfolge an einem angegebenen Abschnitt in der Initialisierungsdatei.
  ''' </summary>
  ''' <param name="lpApplicationName">Name eines Abschnitts</param>
  ''' <param name="lpString">Die in die Datei zu schreibenden Einträge, die jeweils NULL-begrenzt sind oder der Wert NULL (Wenn ein NULL-Wert angegeben ist, wird der gesamte Abschnitt gelöscht).</param>
  ''' <param name="lpFileName">Name Initialisierungsdatei; Bei Anwendung auf Windows NT: Ist dieser Parameter NULL, so wird die Datei WIN.INI verwendet.</param>
  ''' <returns>Der Rückgabewert ist bei erfolgreicher Ausführung ungleich Null. Wenn die Funktion fehlschlägt oder wenn sie für den letzten Aufruf in die Initialisierungsdatei geschrieben wird, wird der Rückgabewert null zurückgegeben.</returns>
  Private Declare Ansi Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpApplicationName As String,
                                                                                                              ByVal lpString As String,
                                                                                                              ByVal lpFileName As String) As Integer
#End Region

#Region "WritePrivateProfileString"
  ''' <summary>
  ''' Diese Funktion ordnet einen String einem Schlüssel in einem Abschnitt einer Initialisierungsdatei zu.
  ''' </summary>
  ''' <param name="lpApplicationName">Name des Abschnitts</param>
  ''' <param name="lpKeyName">Name des Eintrags (z.B. "Objects", wenn der Abschnitt "[System]" lautet)</param>
  ''' <param name="lpString">String, der dem in lpKeyName angegebenen Schlüssel zugeordnet werden soll (z.B. "Winword /dde"); Wenn NULL angegeben ist, wird der Schlüssel, auf den in lpKeyName verwiesen wird, gelöscht.</param>
  ''' <param name="lpFileName">Name der Initialisierungsdatei; Bei Anwendung auf Windows NT: Ist dieser Parameter NULL, so wird die Datei WIN.INI verwendet.</param>
  ''' <returns>Der Rückgabewert ist bei erfolgreicher Ausführung ungleich Null. Wenn die Funktion fehlschlägt oder wenn sie für den letzten Aufruf in die Initialisierungsdatei geschrieben wird, wird der Rückgabewert null zurückgegeben.</returns>
  Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String,
                                                                                                            ByVal lpKeyName As String,
                                                                                                            ByVal lpString As String,
                                                                                                            ByVal lpFileName As String) As Integer
#End Region

#Region "Eigene Funktionen"

#Region "ReadFromIni"
  ''' <summary>
  ''' Auslesen eines Eintrages (Values) aus einer angegebenen ini-Datei (lpFileName)
  ''' </summary>
  ''' <param name="pstrApplikation">Name des Abschnitts (z.B. "Applikations-String" bei einer geänderten Procyon-Datei)
  ''' im Initialisierungsdatei</param>
  ''' <param name="pstrSchluessel">Name des Schlüssels (z.B. "Architekt") im gewünschten Abschnitt der 
  ''' Initialisierungsdatei, dessen Wert gewünscht ist.</param>
  ''' <param name="pstrDefaultText">Wert, falls Datei nicht gefunden wird oder ein anderer Fehler auftritt.</param>
  ''' <param name="pstrDatei">Name der Initialisierungsdatei</param>
  ''' <returns>Wert des Values oder einen Default-Wert</returns>
  Public Shared Function ReadFromIni(pstrApplikation As String,
                                     pstrSchluessel As String,
                                     pstrDefaultText As String,
                                     pstrDatei As String) As String
    ' The same text heads the verbose entry and the warning entry below, so a failure can be
    ' matched to its call by the parameter values.
    Dim strMethodName As String = String.Format("IniFileHelper.ReadFromIni(""{0}"", ""{1}"", ""{2}"", ""{3}"")",
                                              pstrApplikation,
                                              pstrSchluessel,
                                              pstrDefaultText,
                                              pstrDatei)
    Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName, TraceEventType.Verbose)

    Dim lngRC As Integer
    ' The buffer holds 512 characters, so the API copies at most 511 plus its terminator. Longer
    ' values come back cut off, with no error.
    Dim strOutput As String = Space(512)

    Try
      ' A missing file returns the default without calling the API. The API would also fall back
      ' to the default in that case, so this check only skips the call.
      If Not System.IO.File.Exists(pstrDatei) Then
        ReadFromIni = pstrDefaultText
        Exit Function
      End If

      ' The default goes to the API as well, so a missing section or key also yields
      ' pstrDefaultText rather than an empty string.
      lngRC = GetPrivateProfileString(pstrApplikation, pstrSchluessel, pstrDefaultText, strOutput, 512, pstrDatei)
      ' lngRC counts the copied characters without the terminator, so Left strips the null and the
      ' unused padding spaces. For example, the value "abc" gives lngRC = 3 and returns "abc".
      ReadFromIni = Left(strOutput, lngRC)

    Catch ex As Exception
      Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName & vbNewLine &
                                                  ErrorHelper.GetErrMsg(ex),
                                                  TraceEventType.Warning)
      ' Any exception is logged as a warning and turned into the default, so callers never see an
      ' exception from this method.
      ReadFromIni = pstrDefaultText
    End Try

  End Function
#End Region

#Region "ReadSection"
  ''' <summary>
  ''' Lesen einer ganzen Section aus einer angegebenen ini-Datei
  ''' </summary>
  ''' <param name="pstrApplikation">Name des Abschnitts (z.B. "Applikations-String" bei einer geänderten Procyon-Datei)
  ''' im Initialisierungsdatei</param>
  ''' <param name="pstrDatei">Name der Initialisierungsdatei</param>
  ''' <returns>Aus Section gelesene Values in Dictionary<string, string></string></returns>
  Public Shared Function ReadSection(pstrApplikation As String,
                                     pstrDatei As String) As Dictionary(Of String, String)
    Dim strMethodName As String = String.Format("IniFileHelper.ReadSection(""{0}"", ""{1}"")",
                                              pstrApplikation,
                                              pstrDatei)
    Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName, TraceEventType.Verbose)

    Try
      Dim lngRC As Integer = 0
      ' A 32767-character buffer holds the whole section. Larger sections are cut off by the API
      ' and still return a partial result.
      Dim strOutput As String = Space(32767)
      Dim dicResult As New Dictionary(Of String, String)

      If System.IO.File.Exists(pstrDatei) Then
        lngRC = GetPrivateProfileSection(pstrApplikation, strOutput, 32767, pstrDatei)

        ' The API fills the buffer with entries separated by null characters. For example, lngRC =
        ' 7 covers "a=1\0b=2", which splits into "a=1" and "b=2".
        For Each strPair As String In (Left(strOutput, lngRC)).Split(Chr(0))
          ' Lines without "=" are skipped, and so are the empty strings that Split produces.
          Dim lngEqualsPos As Integer = strPair.IndexOf("=")
          If lngEqualsPos >= 0 Then
            ' IndexOf is zero-based, but Mid is one-based, hence the +2. For "a=1", the position
            ' is 1, so Left(…, 1) gives "a" and Mid(…, 3) gives "1". A repeated key keeps its
            ' first value, as GetPrivateProfileString does.
            If Not dicResult.ContainsKey(Left(strPair, lngEqualsPos)) Then
              dicResult.Add(Left(strPair, lngEqualsPos), Mid(strPair, lngEqualsPos + 2))
            End If
          End If
        Next
      End If

      ' A missing file yields an empty dictionary, never Nothing.
      Return dicResult

    Catch ex As Exception
      Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName & vbNewLine &
                                                  ErrorHelper.GetErrMsg(ex),
                                                  TraceEventType.Warning)
      ' Callers get the same empty dictionary for an error as for an empty section.
      Return New Dictionary(Of String, String)
    End Try
  End Function
#End Region

#Region "ReadSectionNames"
  ''' <summary>
  ''' Lesen aller Section-Namen aus einer angegebenen ini-Datei
  ''' </summary>
  ''' <param name="pstrDatei">Name der Initialisierungsdatei</param>
  ''' <returns>List(of String) mit allen Sectionnamen</returns>
  Public Shared Function ReadSectionNames(pstrDatei As String) As List(Of String)
    Dim strMethodName As String = String.Format("IniFileHelper.ReadSectionNames(""{0}"")",
                                              pstrDatei)
    Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName, TraceEventType.Verbose)

    Try
      Dim strOutput As String = Space(32767)
      Dim listResult As New List(Of String)

      If System.IO.File.Exists(pstrDatei) Then
        ' Same null-separated layout as in ReadSection. The 32767-character buffer bounds the
        ' total length of all section names.
        Dim lngRC As Integer = GetPrivateProfileSectionNames(strOutput, 32767, pstrDatei)
        For Each strSectionName As String In (Left(strOutput, lngRC)).Split(Chr(0))
          ' Empty entries from Split are dropped, so the list holds only real section names.
          If Not String.IsNullOrEmpty(strSectionName) Then
            listResult.Add(strSectionName)
          End If
        Next
      End If

      Return listResult

    Catch ex As Exception
      Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName & vbNewLine &
                                                  ErrorHelper.GetErrMsg(ex),
                                                  TraceEventType.Warning)
      Return New List(Of String)
    End Try
  End Function
#End Region

#Region "WriteSection"
  ''' <summary>
  ''' Schreiben der Values an einer angegebenen Section in einer angegebenen ini-Datei
  ''' </summary>
  ''' <param name="pstrApplikation"></param>
  ''' <param name="pdicSections">Dictionary(Of String, String)</param>
  ''' <param name="pstrDatei">Name der Initialisierungsdatei</param>
  ''' <returns>true/false</returns>
  Public Shared Function WriteSection(pstrApplikation As String,
                                      pdicSections As Dictionary(Of String, String),
                                      pstrDatei As String) As Boolean
    ' This text is only for the log. Entries appear as {"a", "1"}, and a Nothing dictionary
    ' appears as {Nothing}.
    Dim strSections As String =
          "{" & If(Not IsNothing(pdicSections),
                   String.Join(", ",
                               From kvp In pdicSections.ToArray
                               Select "{""" & kvp.Key & """, """ & kvp.Value & """}"),
                   "Nothing") & "}"
    Dim strMethodNameWithParams As String = String.Format("IniFileHelper.WriteSection(""{0}"", {1}, ""{2}"")", pstrApplikation, strSections, pstrDatei)
    Common.VB.Classes.Logging.Logger.WriteEntry(strMethodNameWithParams, TraceEventType.Verbose)

    Try
      ' A Nothing dictionary returns False before the file is touched. It does not delete the
      ' section.
      If IsNothing(pdicSections) Then Return False

      ' The API expects entries separated by null characters and ended by an extra null. For
      ' example, {"a","1"},{"b","2"} becomes "a=1\0b=2\0". The existing section content is
      ' replaced by exactly these entries.
      Dim strData As String = String.Join(Chr(0), From kvp In pdicSections Select kvp.Key & "=" & kvp.Value) & Chr(0)
      ' The API reports success as nonzero and failure as zero.
      Return WritePrivateProfileSection(pstrApplikation, strData, pstrDatei) <> 0
    Catch ex As Exception
      Common.VB.Classes.Logging.Logger.WriteEntry(strMethodNameWithParams & vbNewLine &
                                                  ErrorHelper.GetErrMsg(ex),
                                                  TraceEventType.Warning)
      Return False
    End Try
  End Function
#End Region

#Region "WriteToIni"
  ''' <summary>
  ''' Schreiben eines Eintrages (Values) in der ini-Datei (lpFileName)
  ''' </summary>
  ''' <param name="pstrApplikation">Name des Abschnitts (z.B. "Applikations-String" bei einer geänderten Procyon-Datei)
  ''' im Initialisierungsdatei</param>
  ''' <param name="pstrSchluessel">Name des Schlüssels (z.B. "Architekt") im gewünschten Abschnitt der Initialisierungsdatei, dessen Wert geändert werden soll.</param>
  ''' <param name="pstrEintrag">Neuer Wert, der in der Initialisierungsdatei geschrieben wird.</param>
  ''' <param name="pstrDatei">Name der Initialisierungsdatei</param>
  ''' <returns>true/false</returns>
  Public Shared Function WriteToIni(pstrApplikation As String,
                                    pstrSchluessel As String,
                                    pstrEintrag As String,
                                    pstrDatei As String) As Boolean
    Dim strMethodName As String = String.Format("IniFileHelper.WriteToIni(""{0}"", ""{1}"", ""{2}"", ""{3}"")",
                                                pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)
    Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName, TraceEventType.Verbose)

    Try
      ' Per the declaration above, a Nothing value deletes the key instead of writing it.
      Return WritePrivateProfileString(pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei) <> 0
    Catch ex As Exception
      Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName & vbNewLine &
                                                  ErrorHelper.GetErrMsg(ex),
                                                  TraceEventType.Warning)
      Return False
    End Try
  End Function
#End Region

#Region "ClearSection"
  ''' <summary>
  ''' Löschen aller Eintrage in einer Section
  ''' </summary>
  ''' <param name="pstrApplikation"></param>
  ''' <param name="pstrDatei"></param>
  ''' <returns></returns>
  Public Shared Function ClearSection(pstrApplikation As String,
                                      pstrDatei As String) As Boolean
    Dim strMethodName As String = String.Format("IniFileHelper.ClearSection(""{0}"", ""{1}"")",
                                                pstrApplikation,
                                                pstrDatei)
    Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName, TraceEventType.Verbose)

    Try
      Dim lngRC As Integer
      ' An empty string is passed here, not Nothing. The declaration notes that Nothing would
      ' delete the whole section.
      Dim strOutput As String = ""

      lngRC = WritePrivateProfileSection(pstrApplikation, strOutput, pstrDatei)

      ' A zero return means failure. It also covers the flushed-write case described in the
      ' declaration.
      Return lngRC <> 0

    Catch ex As Exception
      Common.VB.Classes.Logging.Logger.WriteEntry(strMethodName & vbNewLine &
                                                  ErrorHelper.GetErrMsg(ex),
                                                  TraceEventType.Warning)
      Return False
    End Try
  End Function
#End Region

#End Region

End Class
End Namespace
