' Runs interop document-management calls from buttons and reports each result in a message box.
' Each button's DataContext is an IDictionary: its "Funktion" entry picks a branch in
' Evt_Button_Click, and the other entries are read by name as that call's arguments. All branches
' share one interop instance, which the DokuMan property creates on first use from AppSettings and
' then keeps. Failures are found by reading LastError right after each call, while a failed
' initialisation becomes an exception. A separate handler lets only one RadExpander stay open at a
' time.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Dokumentenmanagement.Interop
Imports Classes


Namespace Views
Public Class DokuManAPIAufrufe
    ''' <summary>
    ''' Cached interop instance, Nothing until the first successful initialisation; read it only
    ''' through DokuMan so the lazy setup runs.
    ''' </summary>
    Private _DokuMan As DokumentenmanagementInterop

    ''' <summary>
    ''' Creates and initialises the interop on first access and returns the same instance
    ''' afterwards. Init gets the server, user and password from the DataAccess settings, the
    ''' current user's name and number, and a fixed caller identifier. If Init leaves LastError
    ''' non-empty, the property throws and does not store the instance, so the next access builds
    ''' and initialises a new one instead of reusing a broken one.
    ''' </summary>
    Private ReadOnly Property DokuMan() As Dokumentenmanagement.Interop.DokumentenmanagementInterop
        Get
            If IsNothing(Me._DokuMan) Then
                Dim da As New DokumentenmanagementInterop
                With AppSettings.Instance
                    da.Init(.DataAccess.Server, .DataAccess.User, .DataAccess.Password, .Benutzer.Name, .Benutzer.Nummer, $"WinArchivDMS.Views.DokuManAPIAufrufe")
                End With
                ' Init reports failure only through LastError, so the check must follow it
                ' directly; once cached, the same instance's LastError is what every branch below
                ' inspects.
                If Not String.IsNullOrEmpty(da.LastError) Then
                    Throw New Exception($"Fehler beim Initialisieren der Dokumentenmanagement-Schnittstelle{vbNewLine}{da.LastError}")
                Else
                    Me._DokuMan = da
                End If
            End If

            Return Me._DokuMan
        End Get
    End Property

    ''' <summary>
    ''' Uses e.Source rather than sender, so one handler can serve every button whose Click event
    ''' reaches it. Clicks from anything that is not a Button, or from a button whose DataContext is
    ''' not an IDictionary, are ignored. Arguments are taken with CStr, CInt and CBool, so a key
    ''' whose value is Nothing arrives as Nothing, 0 or False. A value that cannot be converted
    ''' makes the conversion throw before the interop is called.
    ''' </summary>
    Private Sub Evt_Button_Click(sender As Object, e As Windows.RoutedEventArgs)
        Dim btn As Button = TryCast(e.Source, Button)
        If Not IsNothing(btn) Then
            Dim dict As IDictionary = TryCast(btn.DataContext, IDictionary)
            If Not IsNothing(dict) Then
                ' Keys are matched exactly as written, and each branch expects its own set of
                ' argument keys in the same dictionary.
                Dim funktion As String = CStr(dict.Item("Funktion"))
                Select Case funktion
                    ' Both list functions share one branch and differ only in which interop method
                    ' fills the list.
                    Case "GetAlleKategorien", "GetAlleVorlagenKategorien"
                        Dim kategorien As KategorieList
                        If String.Equals(funktion, "GetAlleVorlagenKategorien") Then
                            kategorien = Me.DokuMan.GetAlleVorlagenKategorien()
                        Else
                            kategorien = Me.DokuMan.GetAlleKategorien()
                        End If
                        ' Every branch follows the same pattern: call, then show LastError as an
                        ' error box and stop if it is non-empty. The result is only used when
                        ' LastError is empty.
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If
                        ' Builds one line per category as "ID - Bezeichnung" and puts a line break
                        ' only between entries. With categories A/"Alpha" and B/"Beta" the text is
                        ' "A - Alpha", a break, then "B - Beta". An empty list gives an empty
                        ' information box.
                        Dim msg As String = ""
                        For i As Integer = 0 To kategorien.Count - 1
                            Dim kategorie As Kategorie = kategorien.Item(i)
                            If Not String.IsNullOrEmpty(msg) Then
                                msg &= $"{vbNewLine}"
                            End If
                            msg &= $"{kategorie.KategorieID} - {kategorie.Bezeichnung}"
                        Next
                        MessageBox.Show(msg, "WinArchivDMS - Alle Kategorien", MessageBoxButton.OK, MessageBoxImage.Information)

                    ' This and several later branches show nothing on success; an error box is the
                    ' only visible feedback.
                    Case "HauptkategorieSpeichern"
                        ' Seven arguments are read from the dictionary in this fixed order. A
                        ' missing boolean key becomes False and a missing string key becomes
                        ' Nothing.
                        DokuMan.HauptkategorieSpeichern(CStr(dict.Item("hauptkategorieID")), CStr(dict.Item("bezeichnung")), cbool(dict.Item("nurTextErlaubt")), CStr(dict.Item("iconFilePath")), cbool(dict.Item("istIntern")), cbool(dict.Item("istVorlage")), CStr(dict.Item("adressgruppenCodexIDs")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "UnterkategorieSpeichern"
                        DokuMan.UnterkategorieSpeichern(CStr(dict.Item("hauptkategorieID")), CStr(dict.Item("unterkategorieID")), CStr(dict.Item("bezeichnung")), CStr(dict.Item("iconFilePath")), cbool(dict.Item("istIntern")), cbool(dict.Item("istVorlage")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "AdresseKeyVonAdresseAustauschen"
                        ' firmenNr goes through CInt, so a numeric string such as "3" is accepted,
                        ' and a missing value becomes 0.
                        DokuMan.AdresseKeyVonAdresseAustauschen(CInt(dict.Item("firmenNr")), CStr(dict.Item("fromAdresseKey")), CStr(dict.Item("toAdresseKey")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "AdresseKeyVonAuftragAustauschen"
                        DokuMan.AdresseKeyVonAuftragAustauschen(CInt(dict.Item("firmenNr")), CStr(dict.Item("auftragKey")), CStr(dict.Item("fromAdresseKey")), CStr(dict.Item("toAdresseKey")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "DokumentDateiAustauschen"
                        DokuMan.DokumentDateiAustauschen(CStr(dict.Item("dokumentGUID")), CStr(dict.Item("dateipfad")), CStr(dict.Item("dateiname")), CBool(dict.Item("checkoutStatusPruefen")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "DokumenteVonAdresseKopieren"
                        DokuMan.DokumenteVonAdresseKopieren(CInt(dict.Item("firmenNr")), CStr(dict.Item("fromAdresseKey")), CStr(dict.Item("toAdresseKey")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "DokumenteVonAdresseLoeschen"
                        DokuMan.DokumenteVonAdresseLoeschen(CInt(dict.Item("firmenNr")), CStr(dict.Item("adresseKey")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "DokumenteVonAuftragKopieren"
                        DokuMan.DokumenteVonAuftragKopieren(CInt(dict.Item("firmenNr")), CStr(dict.Item("fromAuftragKey")), CStr(dict.Item("toAuftragKey")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "DokumenteVonAuftragLoeschen"
                        DokuMan.DokumenteVonAuftragLoeschen(CInt(dict.Item("firmenNr")), CStr(dict.Item("auftragKey")), CStr(dict.Item("adresseKey")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    ' Three outcomes: an interop error, no matching category (Nothing with no
                    ' error), or the category's Bezeichnung. The requested ID is repeated in the
                    ' "not found" and success texts.
                    Case "GetKategorie"
                        Dim kategorieID As String = CStr(dict.Item("kategorieID"))
                        Dim kategorie As Kategorie = DokuMan.GetKategorie(kategorieID)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        ElseIf IsNothing(kategorie) Then
                            MessageBox.Show($"Kategorie {kategorieID} nicht gefunden.", "WinArchivDMS - GetKategorie", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        Else
                            MessageBox.Show($"Kategorie {kategorieID}: {kategorie.Bezeichnung}", "WinArchivDMS - GetKategorie", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    ' Takes no arguments from the dictionary; only LastError is checked
                    ' afterwards.
                    Case "DokumenteDownloaden"
                        Me.DokuMan.DokumenteDownloaden()
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "DokumentUploaden"
                        Me.DokuMan.DokumentUploaden(CInt(dict.Item("firmenNr")), CStr(dict.Item("dokumentGUID")), CStr(dict.Item("geraeteID")), CStr(dict.Item("adresseKey")), CStr(dict.Item("auftragKey")), CStr(dict.Item("kategorieID")), CStr(dict.Item("ordnerPfad")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    ' sqlCond is passed to the interop exactly as stored in the dictionary. Only
                    ' the number of returned documents is shown, not their contents.
                    Case "GetDokumenteBySQL"
                        Dim dokumente As DokumentList = Me.DokuMan.GetDokumenteBySQL(CStr(dict.Item("sqlCond")), CBool(dict.Item("volltextEinlesen")), CBool(dict.Item("ordnerPfadErmitteln")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If
                        Dim msg As String = $"{dokumente.Count.ToString} Dokumente gefunden."
                        MessageBox.Show(msg, "WinArchivDMS - GetDokumenteBySQL", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return

                    ' Each field is paired with a "...Aktualisieren" flag key. When the flag is
                    ' False, Nothing is passed in place of the field's value, so only flagged
                    ' fields carry values. The date is passed only when its flag is set and the
                    ' stored value differs from the default Date. Otherwise the fixed date literal
                    ' at the end is passed, because a Date argument cannot be Nothing.
                    Case "DokumentDatenAktualisieren"
                        Dim gelungen As Boolean = DokuMan.DokumentDatenAktualisieren(
                            If(CBool(dict.Item("dokumentGUIDAktualisieren")), CStr(dict.Item("dokumentGUID")), Nothing),
                            If(CBool(dict.Item("bearbStatusAktualisieren")), CStr(dict.Item("bearbStatus")), Nothing),
                            If(CBool(dict.Item("schlagworteAktualisieren")), CStr(dict.Item("schlagworte")), Nothing),
                            If(CBool(dict.Item("bezeichnungAktualisieren")), CStr(dict.Item("bezeichnung")), Nothing),
                            If(CBool(dict.Item("beschreibungAktualisieren")), CStr(dict.Item("beschreibung")), Nothing),
                            If(CBool(dict.Item("dateinameAktualisieren")), CStr(dict.Item("dateiname")), Nothing),
                            If(CBool(dict.Item("datenQuelleAktualisieren")), CStr(dict.Item("datenQuelle")), Nothing),
                            If(CBool(dict.Item("erstelltDurchAktualisieren")), CStr(dict.Item("erstelltDurch")), Nothing),
                            If(CBool(dict.Item("erstelltAmAktualisieren")) And Not CDate(dict.Item("erstelltAm")) = Nothing, CDate(dict.Item("erstelltAm")), #12/30/1899#))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            ' The If picks the middle word, giving "Dokument aktualisiert." when
                            ' gelungen is True and "Dokument nicht aktualisiert." when it is
                            ' False.
                            MessageBox.Show($"Dokument{If(gelungen, " ", " nicht ")}aktualisiert.", "WinArchivDMS - DokumentDatenAktualisieren", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    Case "DokumentInVerzeichnisLoeschen"
                        Dim dokumentGUID As String = CStr(dict.Item("dokumentGUID"))
                        Dim verzeichnisGUID As String = CStr(dict.Item("verzeichnisGUID"))
                        ' A False result with an empty LastError means the document was not found
                        ' in that directory, not that an error occurred.
                        Dim gelungen As Boolean = DokuMan.DokumentInVerzeichnisLoeschen(dokumentGUID, verzeichnisGUID)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show($"Dokument{If(gelungen, " gelöscht.", " nicht im Verzeichnis gefunden.")}", "WinArchivDMS - DokumentInVerzeichnisLoeschen", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    Case "DokumentUeberallLoeschen"
                        Dim dokumentGUID As String = CStr(dict.Item("dokumentGUID"))
                        ' The returned count is shown as is, so 0 with no error reports "0
                        ' Dokument(e) gelöscht."
                        Dim anzahlGeloeschte As Integer = DokuMan.DokumentUeberallLoeschen(dokumentGUID)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show($"{anzahlGeloeschte.ToString} Dokument(e) gelöscht.", "WinArchivDMS - DokumentUeberallLoeschen", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If


                    Case "DokumentVerschieben"
                        Dim sourceDokumentGUID As String = CStr(dict.Item("sourceDokumentGUID"))
                        Dim sourceVerzeichnisGUID As String = CStr(dict.Item("sourceVerzeichnisGUID"))
                        Dim destFirmenNr As Integer = CInt(dict.Item("destFirmenNr"))
                        Dim destAdresseKey As String = CStr(dict.Item("destAdresseKey"))
                        Dim destAuftragKey As String = CStr(dict.Item("destAuftragKey"))
                        Dim destKategorieID As String = CStr(dict.Item("destKategorieID"))
                        Dim destOrdnerPfad As String = CStr(dict.Item("destOrdnerPfad"))
                        ' Needs a source document plus a source directory GUID, and a full
                        ' destination of company number, address key, order key, category and
                        ' folder path. A Nothing result with no LastError is shown as "not found
                        ' in the directory".
                        Dim dok As Dokument = DokuMan.DokumentVerschieben(sourceDokumentGUID, sourceVerzeichnisGUID, destFirmenNr, destAdresseKey, destAuftragKey, destKategorieID, destOrdnerPfad)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show(If(Not IsNothing(dok), $"Dokument verschoben.", $"Dokument nicht im Verzeichnis gefunden."), "WinArchivDMS - DokumentVerschieben", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    Case "DokumentAblegen"
                        Dim dokumentGUID As String = CStr(dict.Item("dokumentGUID"))
                        Dim firmenNr As Integer = CInt(dict.Item("firmenNr"))
                        Dim adresseKey As String = CStr(dict.Item("adresseKey"))
                        Dim auftragKey As String = CStr(dict.Item("auftragKey"))
                        Dim kategorieID As String = CStr(dict.Item("kategorieID"))
                        Dim ordnerPfad As String = CStr(dict.Item("ordnerPfad"))
                        ' Like the move and copy branches, a Nothing Dokument without an error
                        ' means the document was not found, and a returned object means success.
                        Dim dok As Dokument = DokuMan.DokumentAblegen(dokumentGUID, firmenNr, adresseKey, auftragKey, kategorieID, ordnerPfad)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show(If(Not IsNothing(dok), $"Dokument abgelegt.", $"Dokument nicht gefunden."), "WinArchivDMS - DokumentAblegen", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    Case "DokumentKopieren"
                        Dim sourceDokumentGUID As String = CStr(dict.Item("sourceDokumentGUID"))
                        Dim destFirmenNr As Integer = CInt(dict.Item("destFirmenNr"))
                        Dim destAdresseKey As String = CStr(dict.Item("destAdresseKey"))
                        Dim destAuftragKey As String = CStr(dict.Item("destAuftragKey"))
                        Dim destKategorieID As String = CStr(dict.Item("destKategorieID"))
                        Dim destOrdnerPfad As String = CStr(dict.Item("destOrdnerPfad"))
                        ' Unlike the move branch, the copy takes no source directory GUID, only
                        ' the document GUID and the destination.
                        Dim dok As Dokument = DokuMan.DokumentKopieren(sourceDokumentGUID, destFirmenNr, destAdresseKey, destAuftragKey, destKategorieID, destOrdnerPfad)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show(If(Not IsNothing(dok), $"Dokument kopiert.", $"Dokument nicht gefunden."), "WinArchivDMS - DokumentKopieren", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    ' Reads "FirmenNr" with a capital F, unlike most other branches, so the data
                    ' context for this button must use that spelling. Exactly two sheets are
                    ' built, from the Bogen1* and Bogen2* keys, and are uploaded in that order.
                    Case "AngErfBoegenUploaden"
                        Dim firmenNr As Integer = CInt(dict.Item("FirmenNr"))
                        Dim angErfBogenList As New AngebotserfassungsbogenList
                        angErfBogenList.Add(New Angebotserfassungsbogen With {.Nummer = CInt(dict.Item("Bogen1Nummer")), .Bezeichnung = CStr(dict.Item("Bogen1Bezeichnung"))})
                        angErfBogenList.Add(New Angebotserfassungsbogen With {.Nummer = CInt(dict.Item("Bogen2Nummer")), .Bezeichnung = CStr(dict.Item("Bogen2Bezeichnung"))})
                        DokuMan.AngErfBoegenUploaden(firmenNr, angErfBogenList)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    ' Only the company number comes from the dictionary. The four positions are
                    ' fixed in code: two rows (Zeile 1 and 2) under sheet number 1 and two under
                    ' sheet number 2, each with its own service number, description and unit.
                    Case "AngErfBogenPositionenUploaden"
                        Dim firmenNr As Integer = CInt(dict.Item("FirmenNr"))
                        Dim angErfBogenPosList As New AngebotserfassungsbogenPositionList
                        angErfBogenPosList.Add(New AngebotserfassungsbogenPosition With {.LeistNr = "Cnt 3qm", .Nummer = 1, .Zeile = 1, .Bezeichnung = "Container 3 qm", .Mengeneinheit = "Stück"})
                        angErfBogenPosList.Add(New AngebotserfassungsbogenPosition With {.LeistNr = "Cnt 5qm", .Nummer = 1, .Zeile = 2, .Bezeichnung = "Container 5 qm", .Mengeneinheit = "Stück"})
                        angErfBogenPosList.Add(New AngebotserfassungsbogenPosition With {.LeistNr = "Kp 1mm", .Nummer = 2, .Zeile = 1, .Bezeichnung = "Kupferblech 1mm", .Mengeneinheit = "Stück"})
                        angErfBogenPosList.Add(New AngebotserfassungsbogenPosition With {.LeistNr = "Kp 2mm", .Nummer = 2, .Zeile = 2, .Bezeichnung = "Kupferblech 2mm", .Mengeneinheit = "Stück"})
                        DokuMan.AngErfBogenPositionenUploaden(firmenNr, angErfBogenPosList)
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    ' Removing before adding leaves exactly one subscription to CodexEditorClosed,
                    ' however often this button is clicked. Without the RemoveHandler, each click
                    ' would add another copy, and one editor close would show several message
                    ' boxes. Removing a handler that is not attached does nothing, so the first
                    ' click is also fine.
                    Case "DokumentEditorOeffnen"
                        RemoveHandler DokuMan.CodexEditorClosed, AddressOf Me.Evt_DokuMan_CodexEditorClosed
                        AddHandler DokuMan.CodexEditorClosed, AddressOf Me.Evt_DokuMan_CodexEditorClosed
                        ' The editor outcome arrives later through CodexEditorClosed, handled by
                        ' Evt_DokuMan_CodexEditorClosed; this call only starts it and checks
                        ' LastError.
                        DokuMan.DokumentEditorOeffnen(CStr(dict.Item("dokumentGUID")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                    Case "UnterschriftenDokumentUploaden"
                        ' The expiry is local time now plus 14 days. For example, an upload on the
                        ' 1st of a 30-day month expires on the 15th at the same time of day.
                        Dim ablaufDatum As Date = Date.Now.AddDays(14)
                        ' Returns the GUID of the uploaded signature document, which becomes the
                        ' id query parameter of the link shown afterwards.
                        Dim unterschriftenDokGUID As String =
                        DokuMan.UnterschriftenDokumentUploaden(CStr(dict.Item("dokumentGUID")), ablaufDatum, CInt(dict.Item("firmenNr")), CStr(dict.Item("adresseKey")), CStr(dict.Item("auftragKey")), CStr(dict.Item("kategorieID")), CStr(dict.Item("ordnerPfad")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            Dim signDeviceUrl As String
                            ' Falls back to the built-in base address when the setting is empty or
                            ' Nothing; otherwise the configured base is used unchanged.
                            If String.IsNullOrEmpty(AppSettings.Instance.OnlineUnterschriftWebServiceBaseUrl) Then
                                signDeviceUrl = "https://signaturdienst.example"
                            Else
                                signDeviceUrl = AppSettings.Instance.OnlineUnterschriftWebServiceBaseUrl
                            End If

                            ' An InputBox is used so the link appears in an editable text field
                            ' the user can copy. Its return value is discarded. With base B and
                            ' GUID G the text is "B/?id=G", so the base must not already end with
                            ' a slash.
                            InputBox("Link zur Unterschriften-Webseite:", "Dokument erfolgreich hochgeladen", $"{signDeviceUrl}/?id={unterschriftenDokGUID}")
                            Return
                        End If

                    Case "DokumentUploadenZuCodexAppPro"
                        ' mitarbeiterGUIDs is passed as one string taken from the dictionary; any
                        ' splitting into several employees is up to the interop.
                        DokuMan.DokumentUploadenZuCodexAppPro(CStr(dict.Item("dokumentGUID")), CStr(dict.Item("mitarbeiterGUIDs")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show("Dokument für Mitarbeiter hochgeladen", "WinArchivDMS - DokumentUploadenZuCodexAppPro", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    ' Same as the branch above, but takes no employee GUIDs and only the document
                    ' GUID.
                    Case "DokumentUploadenZuCodexAppProFuerAlle"
                        DokuMan.DokumentUploadenZuCodexAppProFuerAlle(CStr(dict.Item("dokumentGUID")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show("Dokument für alle Mitarbeiter hochgeladen", "WinArchivDMS - DokumentUploadenZuCodexAppProFuerAlle", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    Case "DokumentEntfernenVonCodexAppPro"
                        DokuMan.DokumentEntfernenVonCodexAppPro(CStr(dict.Item("dokumentGUID")), CStr(dict.Item("mitarbeiterGUIDs")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show("Dokument für Mitarbeiter entfernt", "WinArchivDMS - DokumentEntfernenVonCodexAppPro", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    Case "DokumentEntfernenVonCodexAppProFuerAlle"
                        DokuMan.DokumentEntfernenVonCodexAppProFuerAlle(CStr(dict.Item("dokumentGUID")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        Else
                            MessageBox.Show("Dokument für alle Mitarbeiter entfernt", "WinArchivDMS - DokumentEntfernenVonCodexAppProFuerAlle", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return
                        End If

                    Case "GetMitarbeiterGUIDsByDokumentGUID"
                        ' No Return follows, because End Select comes right after this branch and
                        ' the handler ends there anyway.
                        Dim mitarbeiterGUIDs As StringList = DokuMan.GetMitarbeiterGUIDsByDokumentGUID(CStr(dict.Item("dokumentGUID")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Else
                            ' Empty or Nothing entries are shown as "NULL" so blank GUIDs remain
                            ' visible. Entries are joined with line breaks under a header line,
                            ' and an empty list shows only the header.
                            Dim msg As String = ""
                            For i As Integer = 0 To mitarbeiterGUIDs.Count - 1
                                Dim guid As String = mitarbeiterGUIDs.Item(i)
                                If Not String.IsNullOrEmpty(msg) Then
                                    msg &= $"{vbNewLine}"
                                End If
                                msg &= If(String.IsNullOrEmpty(guid), "NULL", guid)
                            Next
                            MessageBox.Show($"MitarbeiterGUIDs:{vbNewLine}{msg}", "WinArchivDMS - GetMitarbeiterGUIDsByDokumentGUID", MessageBoxButton.OK, MessageBoxImage.Information)
                        End If

                    Case "GetDokumentGUIDsByMitarbeiterGUID"
                        ' Mirror of the branch above: from one employee GUID to the document
                        ' GUIDs, listed in the same "NULL"-substituting format.
                        Dim dokumentGUIDs As StringList = DokuMan.GetDokumentGUIDsByMitarbeiterGUID(CStr(dict.Item("mitarbeiterGUID")))
                        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
                            MessageBox.Show(DokuMan.LastError, "WinArchivDMS - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Else
                            Dim msg As String = ""
                            For i As Integer = 0 To dokumentGUIDs.Count - 1
                                Dim guid As String = dokumentGUIDs.Item(i)
                                If Not String.IsNullOrEmpty(msg) Then
                                    msg &= $"{vbNewLine}"
                                End If
                                msg &= If(String.IsNullOrEmpty(guid), "NULL", guid)
                            Next
                            MessageBox.Show($"DokumentGUIDs:{vbNewLine}{msg}", "WinArchivDMS - GetDokumentGUIDsByMitarbeiterGUID", MessageBoxButton.OK, MessageBoxImage.Information)
                        End If

                    ' Unknown function names are ignored without any message.
                    Case Else
                        ' nichts

                End Select
            End If
        End If

    End Sub


#Region "DokumentenManagementHandler"

    ''' <summary>
    ''' Raised by the interop when the editor opened by DokumentEditorOeffnen closes. It reports the
    ''' document GUID and the editor's exit code. It is attached in that branch, and the
    ''' remove-then-add order there lets it fire once per close.
    ''' </summary>
    Private Sub Evt_DokuMan_CodexEditorClosed(dokumentGUID As String, exitCode As Integer)
        MessageBox.Show($"Das PDF-Dokument mit der GUID {dokumentGUID} wurde mit dem Programm-Rückgabe-Wert {exitCode} geschlossen.")
    End Sub

#End Region

    ''' <summary>
    ''' Gives accordion behaviour: when one expander opens, every other RadExpander below the sender
    ''' is collapsed. The sender must be a DependencyObject, or the CType cast throws.
    ''' ChildrenOfType searches the sender's visual descendants, so expanders outside that container
    ''' are untouched.
    ''' </summary>
    Private Sub Evt_RadExpander_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        ' The matches are copied into a List first, so the collection being looped over is fixed
        ' before any IsExpanded change alters the tree.
        Dim exps As List(Of RadExpander) = CType(sender, DependencyObject).ChildrenOfType(Of RadExpander)().ToList()
        For Each exp As RadExpander In exps
            ' Compares by reference, so only the expander that raised the event stays open.
            If exp IsNot e.Source Then
                exp.IsExpanded = False
            End If
        Next
    End Sub
End Class
End Namespace
