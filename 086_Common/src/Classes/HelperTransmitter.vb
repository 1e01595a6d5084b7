' Keeps the company address record in step during setup and decides from it whether setup may
' proceed. An address moves between the methods as a list of "Key=Value" strings, and it is joined
' with "|" whenever it goes to or comes from the ITransmitter. PruefeSetupBerechtigung drives
' everything. It loads the transmitter, reads the address from the database or from the
' Firm23Reg.xml backup, and may register from a template through LizenzDateiEinlesen. It then has
' the address completed by PruefeFirmenAdresse, writes it back and compares it with the web
' server. The shared state is AppSettings: its paths, its install mode and the Status result that
' the other methods leave for callers. Most helpers report failure through a ByRef message string,
' so a non-empty message is the error signal.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Data.SqlClient
Imports Common.VB
Imports Common.VB.Classes

Namespace Classes
    ''' <summary>
    ''' Holds only Shared members and no fields of its own. Each call depends only on its arguments,
    ''' on AppSettings and on the transmitter passed in.
    ''' </summary>
    Public Class HelperTransmitter

#Region "Firmenadresse"
        ''' <summary>
        ''' Rewrites the existing Firm23Reg.xml backup from the "|"-separated address. During a
        ''' basic installation with no calsavex.ini under VelvelorPfad, it first sets or replaces
        ''' KundeNr, KundeLfdNr and KundeGUID with the given values. It writes nothing if the
        ''' address is empty or if neither restore folder holds a Firm23Reg.xml, so it only
        ''' refreshes a backup that already exists. prefstrErrMsg is assigned only on failure, so
        ''' the caller has to clear it first.
        ''' </summary>
        Public Shared Sub ErgaenzeXML(ByVal pstrVelvelorAdresse As String, ByVal pstrKundeNr As String, ByVal pstrKundeLfdNr As String, ByVal pstrKundeGUID As String, ByVal poTransmit As LIC_Transmit_Interfaces.ITransmitter, ByRef prefstrErrMsg As String)
            Try
                Dim lisFirmenAdresse As New List(Of String)
                Dim strErrMsg As String = ""
                Dim blnNeueInstallation As Boolean = False

                ' Übergebene Adresse aufteilen
                If Not String.IsNullOrEmpty(pstrVelvelorAdresse) Then
                    ' The IsNullOrEmpty guard matters because "".Split("|") yields one empty
                    ' entry, which would defeat the Count = 0 exit below. With the guard,
                    ' "Name1=A|PLZ=1" becomes ["Name1=A","PLZ=1"] and an empty input stays at
                    ' Count 0.
                    lisFirmenAdresse = pstrVelvelorAdresse.Split("|").ToList
                End If

                ' Wenn keine Adresse übergeben wurde, zurück
                If lisFirmenAdresse.Count = 0 Then Exit Sub

                ' Prüfung einer neuen Installation → calsavex.ini in Velvelor-Verzeichnis vorhanden?
                If AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Grundinstallation Then
                    ' A missing calsavex.ini is taken as the sign of a fresh installation, but
                    ' only in the Grundinstallation mode. In every other mode the identity fields
                    ' are written back unchanged.
                    If Not File.Exists(AppSettings.VelvelorPfad.TrimEnd("\") & "\calsavex.ini") Then blnNeueInstallation = True
                End If

                ' Ist XML-Datei noch vorhanden?
                If Not File.Exists(AppSettings.CDPfadRestore.TrimEnd("\") & "\Firm23Reg.xml") AndAlso Not File.Exists(AppSettings.VelvelorPfadRestore.TrimEnd("\") & "\Firm23Reg.xml") Then
                    ' The backup is only refreshed, never created here, so the method stops when
                    ' neither CDPfadRestore nor VelvelorPfadRestore holds the file.
                    Exit Sub
                End If

                ' Prüfung einer neuen Installation → fehlende Daten wurden nun abgefragt, XML-Datei ergänzen und Wert übergeben
                If blnNeueInstallation Then
                    ' KundeNr:
                    Dim index As Integer = lisFirmenAdresse.FindIndex(Function(str) str.StartsWith("KundeNr="))
                    poTransmit.GetVelvelorKundeNrEncrypted(pstrKundeNr)
                    ' Replacing at the found index keeps the line order; a missing key is appended
                    ' instead. For example, ["Name1=A","KundeNr=5"] with pstrKundeNr "7" becomes
                    ' ["Name1=A","KundeNr=7"]. The number stays plain in the list because
                    ' WriteXMLFirmenAdresse encrypts it on save.
                    If index >= 0 Then lisFirmenAdresse(index) = "KundeNr=" & pstrKundeNr Else lisFirmenAdresse.Add("KundeNr=" & pstrKundeNr)

                    ' KundeLfdNr:
                    index = lisFirmenAdresse.FindIndex(Function(str) str.StartsWith("KundeLfdNr="))
                    If index >= 0 Then lisFirmenAdresse(index) = "KundeLfdNr=" & pstrKundeLfdNr Else lisFirmenAdresse.Add("KundeLfdNr=" & pstrKundeLfdNr)

                    ' KundeGUID:
                    index = lisFirmenAdresse.FindIndex(Function(str) str.StartsWith("KundeGUID="))
                    If index >= 0 Then lisFirmenAdresse(index) = "KundeGUID=" & pstrKundeGUID Else lisFirmenAdresse.Add("KundeGUID=" & pstrKundeGUID)
                End If

                ' Adresse bereinigen und Schreiben
                WriteXMLFirmenAdresse(lisFirmenAdresse, poTransmit, strErrMsg)

                ' WriteXMLFirmenAdresse catches its own exceptions and returns them as text. A
                ' write failure therefore only reaches the caller if it is copied here and logged.
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Common.VB.Classes.Logging.Logger.WriteEntry(strErrMsg, TraceEventType.Error, "")
                    prefstrErrMsg = strErrMsg
                End If
            Catch ex As Exception
                ' Any exception, for example from a null poTransmit in the identity branch, is
                ' returned as the message and never rethrown.
                prefstrErrMsg = ex.Message.ToString
            End Try
        End Sub

        ''' <summary>
        ''' Registers a customer from the encrypted Firm23Reg.template. It decrypts and parses the
        ''' template, gets the next free KundeLfdNr from the web server and uploads the address. It
        ''' then reads the address back to learn the KundeGUID, uploads any licences and saves the
        ''' backup XML. The result has three meanings: True with an empty message means registered,
        ''' False with a message means failed, and False with an empty message means no template.
        ''' There is no Try block here, so parse and key-lookup exceptions go to the caller's
        ''' handler.
        ''' </summary>
        Private Shared Function LizenzDateiEinlesen(ByVal pTransmit As LIC_Transmit_Interfaces.ITransmitter, ByRef prefstrErrMsg As String) As Boolean
            ' Cleared first so that "False with an empty message" can mean only that no template
            ' was found; PruefeSetupBerechtigung continues with the normal check in that case.
            prefstrErrMsg = ""

            Dim strPfadDatei As String = AppSettings.CDPfadRestore.TrimEnd("\") & "\Firm23Reg.template"
            If Not File.Exists(strPfadDatei) Then
                Return False
            End If

            ' Komplette Datei
            Dim xdoc As XDocument = XDocument.Parse(Cryptography.Coding.Decrypt(File.ReadAllText(strPfadDatei), "CODING_KEY_PLACEHOLDER"))

            ' Einzelnen Daten lesen
            Dim firmenAdrEntry As New Dictionary(Of String, String)()
            ' Flattens the template's root children into a dictionary, using the element name as
            ' key and the element text as value. A repeated element name makes Dictionary.Add
            ' throw.
            xdoc.Root.Elements().ToList().ForEach(Sub(elem) firmenAdrEntry.Add(elem.Name.ToString, elem.Value))
            ' KundeNr must be present in the template; otherwise the indexer throws
            ' KeyNotFoundException.
            Dim strKundenNr As String = firmenAdrEntry("KundeNr")

            ' Nächste freie Lfd-Nr per WebServer ermitteln
            Dim intLfdNr As Integer = pTransmit.GetWebServerNaechsteFreieLfdNr(strKundenNr)
            ' A LastError and a returned number of 0 both count as failure. The message shows
            ' LastError when there is one, otherwise the text "LfdNr = 0".
            If (Not String.IsNullOrEmpty(pTransmit.LastError) Or intLfdNr = 0) Then
                prefstrErrMsg = "Fehler beim Ermitteln der LfdNr" & vbCrLf & vbCrLf
                prefstrErrMsg &= If(Not String.IsNullOrEmpty(pTransmit.LastError), pTransmit.LastError, "LfdNr = 0")
                Return False
            End If

            ' LfdNr in Adressdaten übernehmen
            firmenAdrEntry("KundeLfdNr") = intLfdNr.ToString

            ' Daten für Velvelor und WebServer aufbereiten
            Dim lisKundenFirmenAdresse As New List(Of String)
            ' Turns the dictionary back into "Key=Value" lines, so { KundeNr:"100", KundeLfdNr:"3"
            ' } is sent as "KundeNr=100|KundeLfdNr=3". A Lizenzen entry from the template is still
            ' part of this upload.
            firmenAdrEntry.ToList.ForEach(Sub(kvp) lisKundenFirmenAdresse.Add(kvp.Key & "=" & kvp.Value))
            Dim strFirmenAdresse As String = String.Join("|", lisKundenFirmenAdresse)

            ' per WebServer schreiben, damit Key-Verträge, Lizenzen und ggf. GUID ergänzt werden
            pTransmit.WriteVelvelorFirmenAdresseToWebServer(strFirmenAdresse)
            ' The transmitter reports failure through LastError rather than by throwing, so
            ' LastError is checked after each call before the next step relies on its result.
            If Not String.IsNullOrEmpty(pTransmit.LastError) Then
                prefstrErrMsg = "Fehler beim Schreiben der Adress-Daten auf den WebServer" & vbCrLf & vbCrLf & pTransmit.LastError
                Return False
            End If

            ' erweiterte Daten per WebServer lesen
            strFirmenAdresse = pTransmit.GetTabelleKundenWebServer(strFirmenAdresse)
            ' The server's reply replaces the request string. An empty reply counts as a failure
            ' even when LastError is empty.
            If (Not String.IsNullOrEmpty(pTransmit.LastError) Or String.IsNullOrEmpty(strFirmenAdresse)) Then
                prefstrErrMsg = "Fehler beim Lesen der Adress-Daten vom WebServer" & vbCrLf & vbCrLf
                prefstrErrMsg &= If(Not String.IsNullOrEmpty(pTransmit.LastError), pTransmit.LastError, "Keine Adress-Daten empfangen.")
                Return False
            End If

            ' erweiterte Daten analysieren
            Dim erwKundenFirmenAdresse As New Dictionary(Of String, String)
            ' Every entry in the reply must contain "=", or index 1 does not exist and the call
            ' throws. Only the text between the first and second "=" is kept as the value, and a
            ' repeated key makes Add throw.
            strFirmenAdresse.Split("|").ToList().ForEach(Sub(strAdrEntry) erwKundenFirmenAdresse.Add(strAdrEntry.Split("=")(0), strAdrEntry.Split("=")(1)))
            ' The server reply has to carry a KundeGUID. The licence upload and the backup file
            ' both use it.
            Dim strGUID As String = erwKundenFirmenAdresse("KundeGUID")

            ' Lizenzen per WebServer schreiben
            Dim strLizenzen As String = ""
            If firmenAdrEntry.TryGetValue("Lizenzen", strLizenzen) Then
                If Not String.IsNullOrEmpty(strLizenzen) Then
                    ' Licences are uploaded under the server-issued GUID, and only when the
                    ' template had a non-empty Lizenzen element.
                    pTransmit.WriteLicencesToWebServer(strGUID, strLizenzen)
                    If Not String.IsNullOrEmpty(pTransmit.LastError) Then
                        prefstrErrMsg = "Fehler beim Schreiben der Lizenzen auf den WebServer" & vbCrLf & vbCrLf & pTransmit.LastError
                        Return False
                    End If
                End If
            End If

            ' Adressdaten fürs Schreiben aufbereiten (Ergänzen um GUID, Lizenzen entfernen)
            firmenAdrEntry("KundeGUID") = strGUID
            ' The address is rebuilt for the backup: the GUID from the server is added and the
            ' licence list is dropped, so only address and identity lines reach the XML.
            firmenAdrEntry.Remove("Lizenzen")
            lisKundenFirmenAdresse.Clear()
            firmenAdrEntry.ToList.ForEach(Sub(kvp) lisKundenFirmenAdresse.Add(kvp.Key & "=" & kvp.Value))

            ' Firmenadresse in XML-Datei schreiben
            Dim strErrMsg As String = ""
            ' WriteXMLFirmenAdresse stores the KundeNr encrypted; ReadXMLFirmenAdresse later
            ' decrypts it through the transmitter.
            WriteXMLFirmenAdresse(lisKundenFirmenAdresse, pTransmit, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrErrMsg = "Fehler beim Schreiben der XML-Datei" & vbCrLf & vbCrLf & strErrMsg
                Return False
            End If

            ' The caller treats True as a completed registration and sets Status to
            ' SetupBerechtigt without running the remaining checks.
            Return True
        End Function

        ''' <summary>
        ''' Prüft die Firmen-Adresse in Velvelor
        ''' </summary>
        Public Shared Function PruefeFirmenAdresse(ByVal pstrVelvelorAdresse As String, ByVal poTransmit As LIC_Transmit_Interfaces.ITransmitter, ByRef prefstrErrMsg As String) As List(Of String)
            ' Returns the address as a list of "Key=Value" lines. It uses the given string first,
            ' then the XML backup, and it opens frmFirmenAdresse when the address is empty or has
            ' an empty Name1, PLZ, Strasse, Ort or EMail value. An empty list comes back in two
            ' cases: after a read error, where prefstrErrMsg is set, and after the user cancels,
            ' where it stays untouched. The caller tells them apart by the message.
            Dim lisFirmenAdresse As New List(Of String)

            Try
                Dim lisEinFirmenAdresse As New List(Of String)
                Dim blnAdresseIncomplete As Boolean = False
                Dim strErrMsg As String = ""

                ' Wenn kein Wert übergeben wurde, Versuch aus XML-Datei Adresse zu lesen
                If Not String.IsNullOrEmpty(pstrVelvelorAdresse) Then
                    ' Only a non-empty string is split. An empty string keeps Count at 0, so the
                    ' XML fallback below runs.
                    lisEinFirmenAdresse = pstrVelvelorAdresse.Split("|").ToList
                End If
                If lisEinFirmenAdresse.Count = 0 Then
                    ' The XML backup is read only when no address string was given. A read error
                    ' ends the method at once with that error text.
                    lisEinFirmenAdresse = ReadXMLFirmenAdresse(poTransmit, strErrMsg)
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                        prefstrErrMsg = strErrMsg
                        Return New List(Of String)
                    End If
                End If

                ' No address from either source counts as incomplete, so the form opens with an
                ' empty list.
                If lisEinFirmenAdresse.Count = 0 Then
                    blnAdresseIncomplete = True
                End If

                ' Sind alle Felder der Firmenadresse gefüllt?
                For Each Zeile As String In lisEinFirmenAdresse
                    If Zeile.Contains("Name1") Then
                        If String.IsNullOrEmpty(Zeile.Substring(Zeile.IndexOf("=") + 1)) Then
                            blnAdresseIncomplete = True
                            Exit For
                        End If
                    End If
                    If Zeile.Contains("PLZ") Then
                        If String.IsNullOrEmpty(Zeile.Substring(Zeile.IndexOf("=") + 1)) Then
                            blnAdresseIncomplete = True
                            Exit For
                        End If
                    End If
                    If Zeile.Contains("Strasse") Then
                        If String.IsNullOrEmpty(Zeile.Substring(Zeile.IndexOf("=") + 1)) Then
                            blnAdresseIncomplete = True
                            Exit For
                        End If
                    End If
                    If Zeile.Contains("Ort") Then
                        If String.IsNullOrEmpty(Zeile.Substring(Zeile.IndexOf("=") + 1)) Then
                            blnAdresseIncomplete = True
                            Exit For
                        End If
                    End If
                    If Zeile.Contains("EMail") Then
                        If String.IsNullOrEmpty(Zeile.Substring(Zeile.IndexOf("=") + 1)) Then
                            blnAdresseIncomplete = True
                            Exit For
                        End If
                    End If
                Next

                ' Wenn Adresse noch nicht vollständig ist
                If blnAdresseIncomplete Then
                    ' Aufforderung, fehlende Adressdaten einzugeben
                    Dim objFrmFirmenAdresse As New frmFirmenAdresse
                    ' The current list is handed to the form. Its FirmenAdresse property is read
                    ' afterwards, and an empty list from it is taken as the user cancelling.
                    objFrmFirmenAdresse.Init(lisEinFirmenAdresse)
                    Dim liOneFirmenAdresse As List(Of String) = objFrmFirmenAdresse.FirmenAdresse
                    objFrmFirmenAdresse.Close()

                    ' Wenn Benutzer die Eingabe abbrach
                    If liOneFirmenAdresse.Count = 0 Then
                        ' Cancelling gives an empty list without a message, which
                        ' PruefeSetupBerechtigung reports as KeineFirmenAdresse.
                        Return New List(Of String)
                    End If

                    ' Adressfelder mit dem Eingereichten füllen bzw. ergänzen
                    Dim intIndexLine As Integer = 0
                    ' Merges the form's lines for the five address keys into the existing list,
                    ' overwriting a line with the same key prefix or appending one. Lines for
                    ' other keys from the form are ignored. For example, ["KundeNr=5","PLZ="]
                    ' merged with ["PLZ=12345","Ort=X"] becomes ["KundeNr=5","PLZ=12345","Ort=X"].
                    Dim blnDataFound As Boolean = False
                    For Each Zeile As String In liOneFirmenAdresse
                        If Zeile.Contains("Name1") Then
                            intIndexLine = lisEinFirmenAdresse.FindIndex(Function(str As String) str.StartsWith("Name1="))
                            blnDataFound = True
                        End If
                        If Zeile.Contains("PLZ") Then
                            intIndexLine = lisEinFirmenAdresse.FindIndex(Function(str As String) str.StartsWith("PLZ="))
                            blnDataFound = True
                        End If
                        If Zeile.Contains("Strasse") Then
                            intIndexLine = lisEinFirmenAdresse.FindIndex(Function(str As String) str.StartsWith("Strasse="))
                            blnDataFound = True
                        End If
                        If Zeile.StartsWith("Ort=") Then
                            intIndexLine = lisEinFirmenAdresse.FindIndex(Function(str As String) str.StartsWith("Ort="))
                            blnDataFound = True
                        End If
                        If Zeile.Contains("EMail") Then
                            intIndexLine = lisEinFirmenAdresse.FindIndex(Function(str As String) str.StartsWith("EMail="))
                            blnDataFound = True
                        End If
                        If blnDataFound Then
                            If intIndexLine >= 0 Then
                                lisEinFirmenAdresse(intIndexLine) = Zeile
                            Else
                                lisEinFirmenAdresse.Add(Zeile)
                            End If
                        End If
                        ' Both markers are reset for each line, so a line matching none of the
                        ' keys is not written into a slot found for the line before it.
                        blnDataFound = False
                        intIndexLine = 0
                    Next
                End If

                ' The merged list is returned as it is, so identity lines such as KundeNr and
                ' KundeGUID from the source survive the form step.
                lisFirmenAdresse = lisEinFirmenAdresse

            Catch ex As Exception
                ' This assignment comes last in the Try block, so any exception leaves the empty
                ' list created at the start as the result.
                prefstrErrMsg = ex.Message.ToString
            End Try

            Return lisFirmenAdresse
        End Function

        ''' <summary>
        ''' Prüft, ob Setup-Berechtigung vorhanden ist
        ''' </summary>
        Public Shared Function PruefeSetupBerechtigung() As Boolean
            ' Decides whether setup may run and records why in AppSettings.Status. It returns True
            ' only for SetupBerechtigt, which becomes SetupBerechtigtJET when blnJetDatenbank is
            ' set, or after a successful template registration. Error paths through the helpers
            ' log the message and set FehlerSetupPruefung. Once the transmitter is loaded,
            ' strDBName is reused as the error buffer for the helper calls.
            Try
                Dim strPfad As String = AppSettings.VelvelorPfad
                Dim strSqlSvr As String = ""
                Dim strLName As String = ""
                Dim strLPW As String = ""
                Dim strDBName As String = ""
                Dim strKundenNrVelvelor As String = ""
                Dim strKundenNrWebServer As String = ""
                Dim strKundeGUIDVelvelor As String = ""
                Dim strKundeGUIDWebServer As String = ""
                Dim lisKundeNrLfdVelvelor As New List(Of String)
                Dim lisKundeNrLfdWebServer As New List(Of String)
                Dim strTabelleVelvelor As String = ""
                Dim strTabelleWebServer As String = ""
                Dim blnSchnellInstallation As Boolean = False
                Dim intLfdNr As Integer = 0
                Dim strLfdNr As String
                Dim intLfdNrWebServer As Integer = 0
                Dim blnKundeNrSchreiben As Boolean
                Dim blnFirmenAdresseSchreiben As Boolean = False
                Dim strLocalServerPath As String = "" ' Pfad zum Firebird-Server - kann vom Transmitter ermittelt oder vom Setup übergeben werden

                ' Verbindungsmöglichkeiten vom Velvelor-Programm ermitteln
                HelperFunctionsSetup.GetSQLServerInfos(strPfad, strSqlSvr, strLName, strLPW, strDBName)

                ' ggf. bei Aufruf von Setup aus der Velvelor-Setup fehlende Datenbankinfos setzen
                ' ggf. ist Neuinstallation vorausgesetzt
                blnKundeNrSchreiben = False
                ' Set only in the Update and WeitererArbeitsplatz modes, when calsavex.ini exists
                ' and GetSQLServerInfos found no SQL server name. It is used only at the end, to
                ' turn SetupBerechtigt into SetupBerechtigtJET.
                Dim blnJetDatenbank As Boolean = False
                If AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update Or AppSettings.InstallationsModus = AppSettings.EnumInstallModus.WeitererArbeitsplatz Then
                    If File.Exists(AppSettings.VelvelorPfad.TrimEnd("\") & "\calsavex.ini") Then
                        blnJetDatenbank = String.IsNullOrEmpty(strSqlSvr)
                    End If
                End If

                ' Der Pfad zum Firebird-Server ist identisch zum Installationspfad zzgl. "Daten"
                If String.IsNullOrEmpty(strPfad) Then
                    strLocalServerPath = String.Empty
                Else
                    ' No separator is inserted, so strPfad has to end in "\" already: a path
                    ' ending "\App\" gives "\App\Daten".
                    strLocalServerPath = strPfad & "Daten"
                End If

                ' Transmitter initialisieren (von LIC_Transmit oder LIC_Transmit_NET, je nachdem, welche Laufzeitversion vorliegt)
                Dim poTransmit As LIC_Transmit_Interfaces.ITransmitter

                ' Transmitter laden
                If blnKundeNrSchreiben Then
                    poTransmit = New LIC_Transmit.Transmit
                    poTransmit.Init(AppSettings.CDPfad, strLocalServerPath, strSqlSvr, strLName, strLPW, 0, blnKundeNrSchreiben)
                Else
                    ' After this call, a non-empty strDBName is taken as the loader's error report
                    ' and ends the check.
                    poTransmit = Transmitter.TransmitterLaden(AppSettings.CDPfad, strLocalServerPath, strSqlSvr, strLName, strLPW, 0, blnKundeNrSchreiben, strDBName)
                    If Not String.IsNullOrEmpty(strDBName) Then
                        Common.VB.Classes.Logging.Logger.WriteEntry(strDBName, TraceEventType.Error, "SetupFehlerSource")
                        AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                        Return False
                    End If
                End If


                ' Versuch aus Velvelor-DB zu lesen
                strTabelleVelvelor = poTransmit.GetTabelleVelvelorAdressDaten
                ' The database is read through the transmitter first. If it reports an error, the
                ' check stops instead of falling back to the XML backup.
                If Not String.IsNullOrEmpty(poTransmit.LastError) Then
                    Common.VB.Classes.Logging.Logger.WriteEntry(poTransmit.LastError, TraceEventType.Warning, "SetupFehlerSource")
                    AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                    Return False
                End If
                If Not String.IsNullOrEmpty(strTabelleVelvelor) Then
                    ' A non-empty table string from the database is used as is; the XML backup is
                    ' read only when it is empty.
                    lisKundeNrLfdVelvelor = strTabelleVelvelor.Split("|").ToList
                Else
                    ' XML-Datei lesen - muss zuerst folgen, da wenn in XML DB-Daten, kann kein Neustart empfohlen werden
                    lisKundeNrLfdVelvelor = ReadXMLFirmenAdresse(poTransmit, strDBName)
                    ' Any message from the XML read is fatal here, whereas a missing file just
                    ' gives an empty list and the check goes on.
                    If Not String.IsNullOrEmpty(strDBName) Then
                        Common.VB.Classes.Logging.Logger.WriteEntry(strDBName, TraceEventType.Error, "SetupFehlerSource")
                        AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                        Return False
                    End If
                End If


                ' KundeGUID ermitteln
                Dim lisTempFirmenAdr As New List(Of String)(lisKundeNrLfdVelvelor)
                ' Pulls one value out of the "Key=Value" lines. FirstOrDefault gives Nothing when
                ' the key is absent, If turns that into "", and Substring(IndexOf("=") + 1) takes
                ' the rest. "KundeGUID=abc" gives IndexOf 9 and "abc"; a missing key gives IndexOf
                ' -1, Substring(0) and "".
                strKundeGUIDVelvelor = lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("KundeGUID="))
                strKundeGUIDVelvelor = If(strKundeGUIDVelvelor, String.Empty)
                strKundeGUIDVelvelor = strKundeGUIDVelvelor.Substring(strKundeGUIDVelvelor.IndexOf("=") + 1)

                ' wenn kein Kunden-GUID gefunden wurde, evtl. neue zusätzliche Registrierung, deshalb vergebene Lizenzen per WebServer holen
                If String.IsNullOrEmpty(strKundeGUIDVelvelor) Then
                    ' Without a GUID the template registration is tried. A message aborts the
                    ' check, True ends it as authorised, and False without a message falls through
                    ' to the normal address check.
                    Dim blnAllLizenzenError As Boolean = LizenzDateiEinlesen(poTransmit, strDBName)
                    If Not String.IsNullOrEmpty(strDBName) Then
                        Common.VB.Classes.Logging.Logger.WriteEntry(strDBName, TraceEventType.Error, "SetupFehlerSource")
                        AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                        Return False
                    End If
                    If blnAllLizenzenError Then
                        AppSettings.Status = AppSettings.EnumSetupStatus.SetupBerechtigt
                        Return True
                    End If

                End If


                ' Firmen-Adresse prüfen
                strDBName = ""
                ' The raw database string is passed on, not the list read so far. When it is
                ' empty, PruefeFirmenAdresse reads the XML backup again itself before the form
                ' step.
                lisKundeNrLfdVelvelor = PruefeFirmenAdresse(strTabelleVelvelor, poTransmit, strDBName)
                If Not String.IsNullOrEmpty(strDBName) Then
                    Common.VB.Classes.Logging.Logger.WriteEntry(strDBName, TraceEventType.Error, "SetupFehlerSource")
                    AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                    Return False
                ElseIf lisKundeNrLfdVelvelor.Count = 0 Then
                    Common.VB.Classes.Logging.Logger.WriteEntry("Keine Firmen-Adresse in der Velvelor-Datenbank gefunden", TraceEventType.Error, "SetupFehlerSource")
                    AppSettings.Status = AppSettings.EnumSetupStatus.KeineFirmenAdresse
                    Return False
                End If

                ' Firmen-Adresse in Velvelor-DB schreiben
                strTabelleVelvelor = String.Join("|", lisKundeNrLfdVelvelor)
                ' strTabelleVelvelor now holds the completed address, and the web server lookups
                ' below use it. If the database write returns False without a LastError, the
                ' address is saved to the XML backup instead.
                blnFirmenAdresseSchreiben = poTransmit.WriteVelvelorFirmenAdresse(strTabelleVelvelor)
                If Not String.IsNullOrEmpty(poTransmit.LastError) Then
                    Common.VB.Classes.Logging.Logger.WriteEntry(poTransmit.LastError, TraceEventType.Error, "SetupFehlerSource")
                    AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                    Return False
                Else
                    ' Firmen-Adresse in XML-Datei schreiben (nur als Backup - falls Probleme auftauchen)
                    If blnFirmenAdresseSchreiben = False Then
                        ' The backup write reuses strDBName as its error buffer. Any message
                        ' aborts the check.
                        WriteXMLFirmenAdresse(lisKundeNrLfdVelvelor, poTransmit, strDBName)
                        If Not String.IsNullOrEmpty(strDBName) Then
                            Common.VB.Classes.Logging.Logger.WriteEntry(strDBName, TraceEventType.Error, "SetupFehlerSource")
                            AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                            Return False
                        End If

                    End If
                End If

                ' Kundendaten aus DB lesen
                lisTempFirmenAdr = New List(Of String)(lisKundeNrLfdVelvelor)
                strKundenNrVelvelor = lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("KundeNr="))
                strKundenNrVelvelor = If(strKundenNrVelvelor, String.Empty)
                ' Uses the same extraction as for the GUID. A missing key gives an empty KundeNr.
                strKundenNrVelvelor = strKundenNrVelvelor.Substring(strKundenNrVelvelor.IndexOf("=") + 1)
                lisTempFirmenAdr = New List(Of String)(lisKundeNrLfdVelvelor)
                strKundeGUIDVelvelor = lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("KundeGUID="))
                strKundeGUIDVelvelor = If(strKundeGUIDVelvelor, String.Empty)
                strKundeGUIDVelvelor = strKundeGUIDVelvelor.Substring(strKundeGUIDVelvelor.IndexOf("=") + 1)
                lisTempFirmenAdr = New List(Of String)(lisKundeNrLfdVelvelor)
                Dim strLfdNrVelvelor As String = If(lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("KundeLfdNr=")), String.Empty)
                ' TryParse leaves intLfdNr at 0 when KundeLfdNr is missing or not numeric.
                ' Together with an empty KundeNr, that decides below whether the server identity
                ' is written back.
                Integer.TryParse(strLfdNrVelvelor.Substring(strLfdNrVelvelor.IndexOf("=") + 1), intLfdNr)

                lisTempFirmenAdr = New List(Of String)(lisKundeNrLfdVelvelor)
                Dim strName1 As String = lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("Name1="))
                strName1 = If(strName1, String.Empty)
                ' A Name1 value with "@" after its first character marks a quick installation:
                ' "Name1=info@x" gives "info@x" with LastIndexOf 4, which is more than 0. A value
                ' starting with "@" gives 0 and does not count.
                If strName1.Substring(strName1.IndexOf("=") + 1).LastIndexOf("@") > 0 Then
                    blnSchnellInstallation = True
                End If

                ' Wenn Internet verfügbar ist
                If poTransmit.IsInternetAvailable = True Then

                    ' Versuch aus Webserver zu lesen - nach DB-Daten
                    strTabelleWebServer = poTransmit.GetTabelleKundenWebServer(strTabelleVelvelor)
                    ' Any transmitter error in the online lookup ends the check with
                    ' FehlerSetupPruefung.
                    If Not String.IsNullOrEmpty(poTransmit.LastError) Then
                        Common.VB.Classes.Logging.Logger.WriteEntry(poTransmit.LastError, TraceEventType.Error, "SetupFehlerSource")
                        AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                        Return False
                    End If
                    If Not String.IsNullOrEmpty(strTabelleWebServer) Then
                        lisKundeNrLfdWebServer = strTabelleWebServer.Split("|").ToList
                    End If
                    ' If the full address finds nothing, the lookup is repeated with every
                    ' KundeGUID line removed, so a record is still found when the local GUID
                    ' differs from the server's.
                    If lisKundeNrLfdWebServer.Count = 0 Then
                        ' erneuter Versuch ohne KundeGUID (für den Fall, wenn neu installiert wurde)
                        strTabelleWebServer = poTransmit.GetTabelleKundenWebServer(String.Join("|", lisKundeNrLfdVelvelor.Where(Function(str) Not str.StartsWith("KundeGUID=")).ToList))
                        If Not String.IsNullOrEmpty(poTransmit.LastError) Then
                            Common.VB.Classes.Logging.Logger.WriteEntry(poTransmit.LastError, TraceEventType.Error, "SetupFehlerSource")
                            AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                            Return False
                        End If
                        If Not String.IsNullOrEmpty(strTabelleWebServer) Then
                            lisKundeNrLfdWebServer = strTabelleWebServer.Split("|").ToList
                        End If
                    End If

                    ' KundeNr, KundeGUID und LfdNr ermitteln
                    If lisKundeNrLfdWebServer.Count > 0 Then
                        ' Same extraction as for the database values. strLfdNr stays as text
                        ' because ErgaenzeXML takes the number as a string.
                        lisTempFirmenAdr = New List(Of String)(lisKundeNrLfdWebServer)
                        strKundenNrWebServer = lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("KundeNr="))
                        strKundenNrWebServer = If(strKundenNrWebServer, String.Empty)
                        strKundenNrWebServer = strKundenNrWebServer.Substring(strKundenNrWebServer.IndexOf("=") + 1)
                        lisTempFirmenAdr = New List(Of String)(lisKundeNrLfdWebServer)
                        strKundeGUIDWebServer = lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("KundeGUID="))
                        strKundeGUIDWebServer = If(strKundeGUIDWebServer, String.Empty)
                        strKundeGUIDWebServer = strKundeGUIDWebServer.Substring(strKundeGUIDWebServer.IndexOf("=") + 1)
                        lisTempFirmenAdr = New List(Of String)(lisKundeNrLfdWebServer)
                        strLfdNr = lisTempFirmenAdr.FirstOrDefault(Function(str) str.StartsWith("KundeLfdNr="))
                        strLfdNr = If(strLfdNr, String.Empty)
                        strLfdNr = strLfdNr.Substring(strLfdNr.IndexOf("=") + 1)
                        Integer.TryParse(strLfdNr, intLfdNrWebServer)

                        ' Wenn keine KundeNr oder LfdNr gefunden wurde, Abbruch 
                        If String.IsNullOrEmpty(strKundenNrWebServer) Or intLfdNrWebServer = 0 Then
                            ' A server record without a KundeNr, or whose KundeLfdNr is missing or
                            ' not a positive-or-negative non-zero number, ends the check as
                            ' SetupRegistriert with a False result.
                            Common.VB.Classes.Logging.Logger.WriteEntry("Keine KundeNr oder LfdNr auf Webserver zu finden", TraceEventType.Error, "SetupFehlerSource")
                            AppSettings.Status = AppSettings.EnumSetupStatus.SetupRegistriert
                            Return False
                        End If

                        ' Prüfen, ob Setup-Berechtigung vorliegt
                        If poTransmit.GetSetupBerechtigung(strTabelleVelvelor) Or blnSchnellInstallation Then
                            ' Either the server's setup authorisation or a quick installation is
                            ' enough for SetupBerechtigt. This status is still subject to the
                            ' later steps that can replace it with FehlerSetupPruefung.
                            AppSettings.Status = AppSettings.EnumSetupStatus.SetupBerechtigt
                        Else
                            AppSettings.Status = AppSettings.EnumSetupStatus.SetupNichtBerechtigt
                        End If

                        If String.IsNullOrEmpty(strKundenNrVelvelor) And intLfdNr = 0 Then
                            ' Only when the local data has neither a KundeNr nor a KundeLfdNr is
                            ' the server identity written into the program through the
                            ' transmitter.
                            Dim blnDone As Boolean = poTransmit.WriteWebServerKundeNrInVelvelorTransmit(strKundenNrWebServer, intLfdNrWebServer, strKundeGUIDWebServer)
                            If Not String.IsNullOrEmpty(poTransmit.LastError) Then
                                Common.VB.Classes.Logging.Logger.WriteEntry(poTransmit.LastError, TraceEventType.Error, "SetupFehlerSource")
                                AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                                Return False
                            End If
                            If blnDone = False Then
                                ' XML ergänzen
                                strDBName = ""
                                ' If the transmitter write reports that it did not happen, the
                                ' identity goes into the XML backup instead. strDBName is cleared
                                ' first because ErgaenzeXML sets it only on failure. ErgaenzeXML
                                ' replaces the identity fields only during a fresh basic
                                ' installation.
                                ErgaenzeXML(strTabelleVelvelor, strKundenNrWebServer, strLfdNr, strKundeGUIDWebServer, poTransmit, strDBName)
                                If Not String.IsNullOrEmpty(strDBName) Then
                                    Common.VB.Classes.Logging.Logger.WriteEntry(strDBName, TraceEventType.Error, "SetupFehlerSource")
                                    AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                                    Return False
                                End If
                            End If
                        End If

                    Else

                        ' Erstinstallation der Firmenadresse auf WebServer
                        ' KundeNr und KundeGUID mit Webserver-Wert wieder in Firmenadr schreiben? Nur als Backup - falls Probleme auftauchen
                        ' damit schreiben und prüfen im Bootstrap passieren kann
                        Dim blnFirmenAdresseWebServer As Boolean = poTransmit.WriteVelvelorFirmenAdresseToWebServer(strTabelleVelvelor)

                        ' This branch runs when the server has no matching record: the address is
                        ' uploaded as a first registration. Both success statuses,
                        ' SchnellInstallation and NeueRegistrierungWebServer, still make the
                        ' method return False at the end, so callers must check Status rather than
                        ' the return value.
                        If blnFirmenAdresseWebServer = False Then
                            strDBName = "Adresse konnte nicht auf WebServer übertragen werden"
                            Common.VB.Classes.Logging.Logger.WriteEntry(strDBName, TraceEventType.Error, "SetupFehlerSource")
                            AppSettings.Status = AppSettings.EnumSetupStatus.FehlerSetupPruefung
                            Return False
                        ElseIf blnSchnellInstallation = True Then
                            AppSettings.Status = AppSettings.EnumSetupStatus.SchnellInstallation
                        Else
                            AppSettings.Status = AppSettings.EnumSetupStatus.NeueRegistrierungWebServer
                        End If
                    End If


                Else
                    ' Wenn kein Internet verfügbar ist
                    If String.IsNullOrEmpty(strKundeGUIDVelvelor) Then
                        ' Without internet access, the status records only whether a KundeGUID is
                        ' known locally. Both cases return False at the end.
                        AppSettings.Status = AppSettings.EnumSetupStatus.KeinInternetKeineKundenNr
                        Common.VB.Classes.Logging.Logger.WriteEntry("Kein Internet verfügbar, keine Registrierung" & vbCrLf & poTransmit.LastError, TraceEventType.Error, "SetupFehlerSource")
                    Else
                        AppSettings.Status = AppSettings.EnumSetupStatus.KeinInternet
                        Common.VB.Classes.Logging.Logger.WriteEntry("Kein Internet verfügbar" & vbCrLf & poTransmit.LastError, TraceEventType.Error, "SetupFehlerSource")
                    End If
                End If


                ' Only SetupBerechtigt leads to True. Every other status is logged with its name
                ' and returns False.
                If AppSettings.Status = AppSettings.EnumSetupStatus.SetupBerechtigt Then
                    If blnJetDatenbank Then
                        AppSettings.Status = AppSettings.EnumSetupStatus.SetupBerechtigtJET
                    End If
                    Return True
                Else
                    Common.VB.Classes.Logging.Logger.WriteEntry("Keine Setup-Berechtigung" & vbCrLf & "Fehler-Status: " & AppSettings.Status.ToString, TraceEventType.Error, "SetupFehlerSource")
                    Return False
                End If

            Catch ex As Exception
                ' The exception is shown in a message box and logged. Status is not changed in
                ' this path, so it keeps whatever value it had before.
                Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
                Common.VB.Classes.Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "SetupFehlerSource")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Liest die Firmen-Adresse aus XML-Datei
        ''' </summary>
        Public Shared Function ReadXMLFirmenAdresse(ByVal poTransmit As LIC_Transmit_Interfaces.ITransmitter, ByRef prefstrErrMsg As String) As List(Of String)
            ' Reads the Firm23Reg.xml backup, first from CDPfadRestore and then from
            ' VelvelorPfadRestore. It returns an empty list with no message when neither file
            ' exists. The lines come out in a fixed order, KundeNr, KundeGUID, KundeLfdNr, Name1,
            ' Strasse, PLZ, Ort, EMail, each only if its element exists.
            prefstrErrMsg = String.Empty
            Dim lisFirmenAdresse As New List(Of String)
            Try
                Dim strPfadDatei As String = AppSettings.CDPfadRestore.TrimEnd("\") & "\Firm23Reg.xml"
                Dim blnKundeNrDecryptionError As Boolean = False
                If Not File.Exists(strPfadDatei) Then
                    If File.Exists(AppSettings.VelvelorPfadRestore.TrimEnd("\") & "\Firm23Reg.xml") Then
                        strPfadDatei = AppSettings.VelvelorPfadRestore.TrimEnd("\") & "\Firm23Reg.xml"
                    Else
                        Return lisFirmenAdresse
                    End If
                End If
                ' XDocument.Load throws on a malformed file; the Catch turns that into the message
                ' and returns an empty list.
                Dim xElem As XElement = XDocument.Load(strPfadDatei).Root
                Dim lisOneFirmenAdresse As New List(Of String)

                If Not IsNothing(xElem.Element("KundeNr")) Then
                    ' The stored KundeNr is encrypted and is decrypted through the transmitter. An
                    ' empty result drops the KundeNr line.
                    Dim strKundeNr As String = poTransmit.GetVelvelorKundeNrDecrypted(xElem.Element("KundeNr").Value.ToString)
                    If String.IsNullOrEmpty(strKundeNr) Then
                        ' Velvelor Kunden-Nr. kann verschiedene Ursachen haben und nicht korrekt ermittelt worden sein
                        ' bei Verschlüsselung und Entschlüsselung kann ein CodeKEY aktualisiert worden sein
                        blnKundeNrDecryptionError = True
                    Else
                        lisOneFirmenAdresse.Add("KundeNr=" & strKundeNr)
                    End If
                End If
                ' After a failed decryption, KundeGUID and KundeLfdNr are left out as well. The
                ' address then has no GUID, which makes PruefeSetupBerechtigung try the template
                ' registration.
                If Not blnKundeNrDecryptionError Then
                    If Not IsNothing(xElem.Element("KundeGUID")) Then lisOneFirmenAdresse.Add("KundeGUID=" & xElem.Element("KundeGUID").Value.ToString)
                    If Not IsNothing(xElem.Element("KundeLfdNr")) Then lisOneFirmenAdresse.Add("KundeLfdNr=" & xElem.Element("KundeLfdNr").Value.ToString)
                End If

                If Not IsNothing(xElem.Element("Name1")) Then lisOneFirmenAdresse.Add("Name1=" & xElem.Element("Name1").Value.ToString)
                If Not IsNothing(xElem.Element("Strasse")) Then lisOneFirmenAdresse.Add("Strasse=" & xElem.Element("Strasse").Value.ToString)
                If Not IsNothing(xElem.Element("PLZ")) Then lisOneFirmenAdresse.Add("PLZ=" & xElem.Element("PLZ").Value.ToString)
                If Not IsNothing(xElem.Element("Ort")) Then lisOneFirmenAdresse.Add("Ort=" & xElem.Element("Ort").Value.ToString)
                If Not IsNothing(xElem.Element("EMail")) Then lisOneFirmenAdresse.Add("EMail=" & xElem.Element("EMail").Value.ToString)

                ' The result is assigned only after every element has been read, so an exception
                ' part-way through returns an empty list, not a partial one.
                lisFirmenAdresse = lisOneFirmenAdresse

            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try

            Return lisFirmenAdresse

        End Function

        ''' <summary>
        ''' Liest Status-Daten aus XML-Datei, zur Anzeige im Register
        ''' </summary>
        Public Shared Function ReadXMLStatus(ByRef prefstrErrMsg As String) As List(Of String)
            ' Reads Status.xml from CDPfad for display, giving up to three lines: Status, KundenNr
            ' and KundenGUID. These keys differ from the address keys KundeNr and KundeGUID. A
            ' missing file gives an empty list and no message.
            prefstrErrMsg = String.Empty
            Dim lisStatus As New List(Of String)
            Try
                Dim strPfadDatei As String = AppSettings.CDPfad.TrimEnd("\") & "\Status.xml"

                If Not File.Exists(strPfadDatei) Then
                    Return lisStatus
                End If
                Dim xElem As XElement = XDocument.Load(strPfadDatei).Root
                Dim lisOneStatus As New List(Of String)

                ' The root element is also named Status, and Element looks only at its children,
                ' so this finds the inner Status value written by WriteXMLStatus.
                If Not IsNothing(xElem.Element("Status")) Then lisOneStatus.Add("Status=" & xElem.Element("Status").Value.ToString)
                If Not IsNothing(xElem.Element("KundenNr")) Then lisOneStatus.Add("KundenNr=" & xElem.Element("KundenNr").Value.ToString)
                If Not IsNothing(xElem.Element("KundenGUID")) Then lisOneStatus.Add("KundenGUID=" & xElem.Element("KundenGUID").Value.ToString)

                lisStatus = lisOneStatus

            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try

            Return lisStatus
        End Function

        ''' <summary>
        ''' Schreibt die übergebene FirmenAdresse in die XML-Datei
        ''' </summary>
        Public Shared Sub WriteXMLFirmenAdresse(ByVal plisFirmenAdresse As List(Of String), ByVal poTransmit As LIC_Transmit_Interfaces.ITransmitter, ByRef prefstrErrMsg As String)
            ' Builds a new FirmenAdresse document with one child element per recognised line and
            ' saves it over Firm23Reg.xml in CDPfadRestore. Lines for other keys are dropped, and
            ' the order of the elements follows the input list. Reads may fall back to
            ' VelvelorPfadRestore, but writes go only to CDPfadRestore.
            prefstrErrMsg = String.Empty
            Try
                Dim XDoc As New XDocument
                Dim strDaten As String = ""
                Dim xeFirmAdresse As New XElement("FirmenAdresse")
                XDoc.Add(xeFirmAdresse)
                For Each Zeile As String In plisFirmenAdresse
                    ' Daten extrahieren - KundeNr.
                    strDaten = ""
                    If Zeile.Contains("KundeNr") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        ' Kunden-Nr. codieren
                        Dim strEncrypted As String = poTransmit.GetVelvelorKundeNrEncrypted(strDaten)
                        xeFirmAdresse.Add(New XElement("KundeNr", strEncrypted))
                    End If
                    ' Daten extrahieren - KundeGUID
                    If Zeile.Contains("KundeGUID") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        xeFirmAdresse.Add(New XElement("KundeGUID", strDaten))
                    End If
                    ' Daten extrahieren - KundeLfdNr
                    If Zeile.Contains("KundeLfdNr") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        xeFirmAdresse.Add(New XElement("KundeLfdNr", strDaten))
                    End If
                    ' Daten extrahieren - Name1
                    If Zeile.Contains("Name1") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        xeFirmAdresse.Add(New XElement("Name1", strDaten))
                    End If
                    ' Daten extrahieren - PLZ
                    If Zeile.Contains("PLZ") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        xeFirmAdresse.Add(New XElement("PLZ", strDaten))
                    End If
                    ' Daten extrahieren - Strasse
                    If Zeile.Contains("Strasse") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        xeFirmAdresse.Add(New XElement("Strasse", strDaten))
                    End If
                    ' Daten extrahieren - Ort
                    If Zeile.StartsWith("Ort=") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        xeFirmAdresse.Add(New XElement("Ort", strDaten))
                    End If
                    ' Daten extrahieren - EMail
                    If Zeile.Contains("EMail") Then
                        strDaten = Zeile.Substring(Zeile.IndexOf("=") + 1)
                        xeFirmAdresse.Add(New XElement("EMail", strDaten))
                    End If

                Next

                Dim strPfadDatei As String = AppSettings.CDPfadRestore.TrimEnd("\") & "\Firm23Reg.xml"
                ' Save replaces any existing file. A missing folder or denied access ends up in
                ' prefstrErrMsg, not in an exception.
                XDoc.Save(strPfadDatei)

            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try

        End Sub

        ''' <summary>
        ''' Schreibt die übergebene Status-Daten in die XML-Datei
        ''' </summary>
        Public Shared Sub WriteXMLStatus(ByVal pstrKundenNr As String, ByVal pstrKundenGUID As String, ByRef prefstrErrMsg As String)
            ' Writes Status.xml in CDPfad with a fixed status text of "Kein Internet". An empty
            ' customer number or GUID is stored as "Nicht vorhanden" so that ReadXMLStatus always
            ' finds all three elements.
            prefstrErrMsg = String.Empty
            Try
                Dim XDoc As New XDocument
                Dim xeStatus As New XElement("Status")
                XDoc.Add(xeStatus)
                xeStatus.Add(New XElement("Status", "Kein Internet"))
                If String.IsNullOrEmpty(pstrKundenNr) Then
                    xeStatus.Add(New XElement("KundenNr", "Nicht vorhanden"))
                Else
                    xeStatus.Add(New XElement("KundenNr", pstrKundenNr))
                End If
                If String.IsNullOrEmpty(pstrKundenGUID) Then
                    xeStatus.Add(New XElement("KundenGUID", "Nicht vorhanden"))
                Else
                    xeStatus.Add(New XElement("KundenGUID", pstrKundenGUID))
                End If

                ' The file goes to CDPfad, not CDPfadRestore, which is the folder ReadXMLStatus
                ' reads from.
                Dim strPfadDatei As String = AppSettings.CDPfad.TrimEnd("\") & "\Status.xml"
                XDoc.Save(strPfadDatei)

            Catch ex As Exception
                prefstrErrMsg = ex.Message.ToString
            End Try

        End Sub

#End Region

    End Class
End Namespace
