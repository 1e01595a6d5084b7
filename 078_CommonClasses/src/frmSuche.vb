''' <summary>
''' Searches a phonebook library through clsTelekom's handle-based functions and passes the chosen
''' address to the calling program through a log file. Each search button calls Init and then
''' Search. Init reopens the phonebook handle hPhonebook and shows its about and version text.
''' Search reads the input fields and calls TBSearch, then copies every readable record and its
''' subrecords into clsAnschluss objects, which are stored in Adressen and bound to grdAdressen.
''' btnOK_Click writes the selected entry to a file named after the first command-line argument, and
''' the Load handler uses the command-line arguments to pre-fill a number search or a radius search.
''' </summary>
Public Class frmSuche

    ''' <summary>
    ''' Phonebook handle from TBInitEx; zero means closed, and any nonzero value counts as True in
    ''' the If tests. Init closes it before reopening and FormClosing closes it and resets it to
    ''' zero.
    ''' </summary>
    Private hPhonebook As Integer
    ''' <summary>
    ''' Results of the last search in insertion order; btnOK_Click reads it by position (grid row
    ''' index + 1), so the grid rows must stay in the same order as the collection.
    ''' </summary>
    Private Adressen As Collection

    ''' <summary>
    ''' First command-line argument; "0" selects a pre-filled number search, and the value becomes
    ''' part of the log file name written by btnOK_Click.
    ''' </summary>
    Private WDThreadID As String
    Private MyTools As New clsCdTools
    ''' <summary>
    ''' True while the extended panel is shown; FormClosing uses it to switch back to the standard
    ''' layout before saving the form position.
    ''' </summary>
    Private MyExpanded As Boolean = False

    ''' <summary>
    ''' Shared by the standard and the extended search button; clearing txtTelNr makes Search take
    ''' the branch driven by cmbNummer and txtNummer instead of the direct number search.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click, btnErweitertSearch.Click
        Init()
        Me.txtTelNr.Text = ""
        Search()
    End Sub

    ''' <summary>
    ''' Opens a fresh phonebook handle before each search, closing any earlier one first so that
    ''' repeated searches don't keep several handles open. It also empties the old results and shows
    ''' the library's about text, the license count and the database identifier in lblInfo.
    ''' </summary>
    Private Sub Init()
        Dim TempPath As String
        Dim ErrMsg As Text.StringBuilder
        Dim Lizenzen As Integer

        Me.Cursor = Cursors.WaitCursor
        ' A new collection and an unbound grid drop the previous results before the new search
        ' fills them again.
        Adressen = New Collection
        grdAdressen.DataSource = Nothing

        TempPath = PathHelper.GetTempPath()

        ' TBInitEx receives this temp path for both of its directory arguments, so the folder must
        ' exist before the call.
        If Not IO.Directory.Exists(TempPath) Then
            IO.Directory.CreateDirectory(TempPath)
        End If
        ErrMsg = New Text.StringBuilder(255)
        Lizenzen = 0
        If hPhonebook Then
            clsTelekom.TBExit(hPhonebook)
        End If
        ' Lizenzen and ErrMsg are filled by the call; ErrMsg may hold up to 255 characters of
        ' error text.
        hPhonebook = clsTelekom.TBInitEx("", TempPath, TempPath, Lizenzen, ErrMsg, 255)

        If hPhonebook Then
            Dim s As New Text.StringBuilder(255)
            clsTelekom.TBGetAboutBoxInformation(s, 255)
            lblInfo.Text = s.ToString
            lblInfo.Text &= vbNewLine & "Anzahl Lizenzen: " & Lizenzen

            Dim buf2 As New Text.StringBuilder(255)
            Dim buf3 As New Text.StringBuilder(255)
            Dim buf4 As New Text.StringBuilder(255)

            Dim buf1 As New Text.StringBuilder(255)

            ' buf1 is read but not shown; only buf2, buf3 and buf4 are joined into the identifier.
            If clsTelekom.TBGetPhonebookVersionInfo(buf1, buf2, buf3, buf4) Then
                lblInfo.Text &= vbNewLine & "Datenbank-Kennung: " & buf2.ToString & buf3.ToString & buf4.ToString
            End If

            ' Repaints the label at once, because the UI thread stays busy with the search that
            ' follows.
            lblInfo.Refresh()
        End If

        ' Any error text is shown, even when a handle was still returned.
        If ErrMsg.Length > 0 Then
            MsgBox(ErrMsg.ToString)
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Runs one search with the current field values. Umkreissuche is True only from
    ''' btnUmkreis_Click, and then the street and PLZ are first turned into coordinates. If no
    ''' handle is open, nothing is searched.
    ''' </summary>
    Private Sub Search(Optional ByVal Umkreissuche As Boolean = False)

        Dim strTelnr As String
        Dim strName As String
        Dim strOrt As String
        Dim strPLZ As String
        Dim strUmkreis As String

        strName = txtName.Text
        strOrt = txtOrt.Text
        ' The extended-panel PLZ wins over the standard one; for example, txtPLZ2 = "" and txtPLZ
        ' = "10115" gives strPLZ = "10115".
        strPLZ = txtPLZ2.Text
        If strPLZ = "" Then
            strPLZ = txtPLZ.Text
        End If

        strTelnr = txtTelNr.Text
        ' The radius is passed as text; "0" stays unless a radius search replaces it with
        ' txtUmkreisKM.
        strUmkreis = "0"

        lblFehler.Text = ""

#Disable Warning BC42016 ' Impliziter Konvertierung von "Long" in "Integer".
        ' Declared Long because the failure branch compares it with a number larger than the
        ' Integer range.
        Dim rc As Long
#Enable Warning BC42016 ' Impliziter Konvertierung von "Long" in "Integer".
        Dim hResult As Integer
        Dim FieldLabelNummerTyp As Integer
        Dim RCStart As Integer
        Dim RecordCount As Integer
        Dim FieldLabelSource As Integer
        Dim FieldLabelPLZTyp As Integer


        If hPhonebook Then

            Me.Cursor = Cursors.WaitCursor

            ' Source label 19 is the default, and 32 is used only for a direct number search from
            ' txtTelNr.
            FieldLabelSource = 19
            If strTelnr <> "" Then
                FieldLabelSource = 32
                FieldLabelNummerTyp = 4
            Else
                ' If no item is selected (SelectedIndex = -1), FieldLabelNummerTyp keeps its
                ' default of 0.
                Select Case cmbNummer.SelectedIndex
                    Case 0 ' Vorwahl, Rufnummer
                        FieldLabelNummerTyp = 0
                    Case 1 ' Fax-Vorwahl, Faxnummer
                        FieldLabelNummerTyp = 1
                    Case 2 ' Mobil-Vorwahl, Mobilnummer
                        FieldLabelNummerTyp = 2
                    Case 3 ' Service-Vorwahl, Servicenummer
                        FieldLabelNummerTyp = 3
                    Case 4 ' Rufnummer
                        FieldLabelNummerTyp = 4
                End Select
                ' In this branch the number comes from the extended-panel field, not from
                ' txtTelNr.
                strTelnr = txtNummer.Text
            End If

            ' Each index maps to the same value; with nothing selected the type stays 0.
            Select Case cmbPLZ.SelectedIndex
                Case 0 ' PLZ
                    FieldLabelPLZTyp = 0
                Case 1 ' Bundesland
                    FieldLabelPLZTyp = 1
                Case 2 ' Reg-Bezirk
                    FieldLabelPLZTyp = 2
                Case 3 ' Landkreis
                    FieldLabelPLZTyp = 3
                Case 4 ' Kfz
                    FieldLabelPLZTyp = 4
                Case 5 ' ACNielsen
                    FieldLabelPLZTyp = 5
            End Select

            ' Coordinates stay 0 unless a radius search fills them through TBGetGeoCoordinates.
            Dim Dlat As Integer = 0
            Dim Dlon As Integer = 0

            If Umkreissuche Then
                ' Shortens the street word before geocoding and writes it back so the user sees
                ' it; for example, "Hauptstrasse" becomes "Hauptstr.". Replace is case-sensitive,
                ' so "Strasse" with a capital S stays unchanged.
                txtUmkreisStrasse.Text = txtUmkreisStrasse.Text.Replace("strasse", "str.")
                txtUmkreisStrasse.Text = txtUmkreisStrasse.Text.Replace("straße", "str.")

                ' A return of 0 means the street and PLZ were not found; the search is then
                ' skipped, and Adressen stays empty because Init already cleared it.
                If clsTelekom.TBGetGeoCoordinates(Me.hPhonebook, Me.txtUmkreisPLZ.Text, Me.txtUmkreisStrasse.Text,
                                                  Dlat, Dlon) = 0 Then
                    MessageBox.Show("Die Strasse/PLZ für die Umkreissuche konnte nicht gefunden werden. Bitte korrigieren Sie die Eingaben.",
                                    "Umkreissuche", MessageBoxButtons.OK)
                    txtUmkreisStrasse.Focus()
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If

                strUmkreis = txtUmkreisKM.Text
            End If

            ' rc, RecordCount and RCStart are reset before the call; RecordCount is then read as
            ' the number of results and rc as the error code.
            rc = 0
            RecordCount = 0
            RCStart = 0

            ' Returns a result handle, where zero means failure.
            hResult = clsTelekom.TBSearch(hPhonebook, strName, txtVorname.Text, txtBeruf.Text, strOrt, txtStrasse.Text,
                                     strPLZ, strTelnr, strUmkreis, Dlat, Dlon, FieldLabelNummerTyp, FieldLabelPLZTyp,
                                     FieldLabelSource, RCStart, RecordCount, rc)

            If hResult Then
                Dim Adresse As clsAnschluss

                Dim i As Integer
                Dim rcRecord As Integer
                Dim rcSubRecord As Integer

                Dim strNachname As Text.StringBuilder
                Dim strVorname As Text.StringBuilder
                Dim strNamenszusatz As Text.StringBuilder
                Dim strBeruf As Text.StringBuilder
                Dim strVerbindungswort12 As Text.StringBuilder
                Dim strNachname2 As Text.StringBuilder
                Dim strVorname2 As Text.StringBuilder
                Dim strNamenszusatz2 As Text.StringBuilder
                Dim strBeruf2 As Text.StringBuilder

                Dim strVerbindungswort23 As Text.StringBuilder
                Dim strNachname3 As Text.StringBuilder
                Dim strVorname3 As Text.StringBuilder
                Dim strNamenszusatz3 As Text.StringBuilder
                Dim strBeruf3 As Text.StringBuilder

                Dim strWeitererText As Text.StringBuilder
                Dim strStrasse As Text.StringBuilder
                Dim strHausnummer As Text.StringBuilder
                Dim bufPLZ As Text.StringBuilder
                Dim bufOrt As Text.StringBuilder
                Dim strVorwahl As Text.StringBuilder
                Dim strRufnummer As Text.StringBuilder
                Dim strEmail As Text.StringBuilder
                Dim strHomepage As Text.StringBuilder

                Dim buf32 As Text.StringBuilder
                Dim buf255 As Text.StringBuilder

                rcRecord = 0
                rcSubRecord = 0

                ' Each index gets a record handle; records whose handle is zero are skipped, so
                ' Adressen can hold fewer entries than RecordCount.
                For i = 0 To RecordCount - 1

                    rcRecord = clsTelekom.TBGetRecord(hResult, i, True, rcRecord)

                    If rcRecord Then
                        ' New buffers for every record, so no text from the previous record can
                        ' remain.
                        strNachname = New Text.StringBuilder(255)
                        strVorname = New Text.StringBuilder(255)
                        strNamenszusatz = New Text.StringBuilder(255)
                        strBeruf = New Text.StringBuilder(255)

                        strVerbindungswort12 = New Text.StringBuilder(255)
                        strNachname2 = New Text.StringBuilder(255)
                        strVorname2 = New Text.StringBuilder(255)
                        strNamenszusatz2 = New Text.StringBuilder(255)
                        strBeruf2 = New Text.StringBuilder(255)

                        strVerbindungswort23 = New Text.StringBuilder(255)
                        strNachname3 = New Text.StringBuilder(255)
                        strVorname3 = New Text.StringBuilder(255)
                        strNamenszusatz3 = New Text.StringBuilder(255)
                        strBeruf3 = New Text.StringBuilder(255)

                        strWeitererText = New Text.StringBuilder(255)
                        strStrasse = New Text.StringBuilder(255)
                        strHausnummer = New Text.StringBuilder(255)
                        bufPLZ = New Text.StringBuilder(255)
                        bufOrt = New Text.StringBuilder(255)
                        strVorwahl = New Text.StringBuilder(255)
                        strRufnummer = New Text.StringBuilder(255)

                        strEmail = New Text.StringBuilder(255)
                        strHomepage = New Text.StringBuilder(255)

                        ' Field numbers 0 to 22 are fixed positions in the record; PLZ (17) and
                        ' Vorwahl (19) are read with a 32-character limit.
                        clsTelekom.TBGetRecordField(rcRecord, 0, strNachname, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 1, strVorname, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 2, strNamenszusatz, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 3, strBeruf, 255)

                        clsTelekom.TBGetRecordField(rcRecord, 4, strVerbindungswort12, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 5, strNachname2, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 6, strVorname2, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 7, strNamenszusatz2, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 8, strBeruf2, 255)

                        clsTelekom.TBGetRecordField(rcRecord, 9, strVerbindungswort23, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 10, strNachname3, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 11, strVorname3, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 12, strNamenszusatz3, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 13, strBeruf3, 255)

                        clsTelekom.TBGetRecordField(rcRecord, 14, strWeitererText, 255)

                        clsTelekom.TBGetRecordField(rcRecord, 15, strStrasse, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 16, strHausnummer, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 17, bufPLZ, 32)
                        clsTelekom.TBGetRecordField(rcRecord, 18, bufOrt, 255)

                        clsTelekom.TBGetRecordField(rcRecord, 19, strVorwahl, 32)
                        clsTelekom.TBGetRecordField(rcRecord, 20, strRufnummer, 255)

                        clsTelekom.TBGetRecordField(rcRecord, 21, strEmail, 255)
                        clsTelekom.TBGetRecordField(rcRecord, 22, strHomepage, 255)

                        Adresse = New clsAnschluss
                        Adresse.Nachname = strNachname.ToString
                        Adresse.Vorname = strVorname.ToString
                        Adresse.Namenszusatz = strNamenszusatz.ToString
                        Adresse.Beruf = strBeruf.ToString

                        Adresse.Verbindungswort12 = strVerbindungswort12.ToString
                        Adresse.Nachname2 = strNachname2.ToString
                        Adresse.Vorname2 = strVorname2.ToString
                        Adresse.Namenszusatz2 = strNamenszusatz2.ToString
                        Adresse.Beruf2 = strBeruf2.ToString

                        Adresse.Verbindungswort23 = strVerbindungswort23.ToString
                        Adresse.Nachname3 = strNachname3.ToString
                        Adresse.Vorname3 = strVorname3.ToString
                        Adresse.Namenszusatz3 = strNamenszusatz3.ToString
                        Adresse.Beruf3 = strBeruf3.ToString

                        Adresse.WeitererText = strWeitererText.ToString
                        Adresse.Strasse = strStrasse.ToString
                        Adresse.Hausnummer = strHausnummer.ToString
                        Adresse.PLZ = bufPLZ.ToString
                        Adresse.Ort = bufOrt.ToString
                        Adresse.Vorwahl = strVorwahl.ToString
                        Adresse.Rufnummer = strRufnummer.ToString
                        Adresse.Mail = strEmail.ToString
                        Adresse.Homepage = strHomepage.ToString

                        Dim p As Integer
                        ' Each subrecord holds one more area code (field 19) and number (field
                        ' 20). These are sorted into fax, mobile or second number.
                        For p = 0 To clsTelekom.TBGetNumberOfSubRecords(rcRecord) - 1


                            rcSubRecord = clsTelekom.TBGetSubRecord(rcRecord, p, 0)
                            If rcSubRecord Then

                                buf32 = New Text.StringBuilder(255)
                                buf255 = New Text.StringBuilder(255)
                                clsTelekom.TBGetRecordField(rcSubRecord, 19, buf32, 32)
                                clsTelekom.TBGetRecordField(rcSubRecord, 20, buf255, 255)

                                'wenn die Telefonnummer mit FAX beginnt, ist es eine Fax-Nummer
                                If buf255.ToString.ToUpper.StartsWith("FAX") Then
                                    ' No check is made here, so a later fax subrecord overwrites
                                    ' an earlier one.
                                    Adresse.VorwahlFax = buf32.ToString
                                    ' The prefix is removed after upper-casing, but the result is
                                    ' not trimmed; for example, "Fax 12345" becomes " 12345".
                                    Adresse.Faxnummer = buf255.ToString.ToUpper.Replace("FAX", "")

                                Else ' falls kein Fax, dann wird die Mobilnummer aus den Subrecords ausgewählt ...
                                    ' An area code that starts with "01" counts as mobile. For
                                    ' mobile and second numbers the first subrecord wins, because
                                    ' the values are set only while the property is still Nothing.
                                    If buf32.ToString.StartsWith("01") Then
                                        If Adresse.Mobilnummer Is Nothing Then
                                            Adresse.VorwahlMobil = buf32.ToString
                                            Adresse.Mobilnummer = buf255.ToString
                                        End If
                                    Else
                                        If Adresse.Rufnummer2 Is Nothing Then
                                            Adresse.Vorwahl2 = buf32.ToString
                                            Adresse.Rufnummer2 = buf255.ToString
                                        End If
                                    End If
                                End If
                                ' Each subrecord handle is released as soon as its two fields are
                                ' read.
                                clsTelekom.TBReleaseHandle(rcSubRecord)
                            End If
                        Next

                        ' The key is the 1-based loop index. Lookups in btnOK_Click use the
                        ' position, so gaps left by skipped records don't matter there.
                        Adressen.Add(Adresse, CStr(i + 1))

                    End If
                Next

                grdAdressen.DataSource = Adressen

                If rcRecord Then
                    clsTelekom.TBReleaseHandle(rcRecord)
                End If
                ' The result handle is released only after all records have been copied into
                ' clsAnschluss objects.
                clsTelekom.TBReleaseHandle(hResult)

                ' With results, OK becomes the form's AcceptButton, so Enter takes over the
                ' selected address.
                If Adressen.Count > 0 Then
                    grdAdressen.Focus()
                    btnOK.Enabled = True
                    Me.AcceptButton = btnOK

                    ' A count of exactly 75 is treated as the display limit and asks the user to
                    ' narrow the search; any other count is reported as found.
                    If RecordCount = 75 Then
                        lblFehler.Text = "Es werden maximal 75 Adressen angezeigt. Bitte grenzen Sie die Suche ein."
                    Else
                        lblFehler.Text = RecordCount.ToString & " Einträge gefunden"
                    End If
                Else
                    lblFehler.Text = "keine Einträge gefunden"
                End If

            Else

                ' For this one return code the library's error text goes to both the label and a
                ' message box; any other code is shown with the error text in the label only.
                If rc = 4294967290 Then
                    Dim buf4 As New Text.StringBuilder(255)

                    clsTelekom.TBGetLastErrorString(hPhonebook, buf4, 255)
                    lblFehler.Text = buf4.ToString
                    MessageBox.Show(buf4.ToString)
                Else
                    lblFehler.Text = "Fehler während der Suche: rc=" & rc
                    Dim buf4 As New Text.StringBuilder(255)
                    clsTelekom.TBGetLastErrorString(hPhonebook, buf4, 255)
                    lblFehler.Text &= " " & buf4.ToString
                End If
                ' OK is disabled after a failed search, so an old selection can't be taken over.
                btnOK.Enabled = False
            End If
        End If
        Me.Cursor = Cursors.Default

    End Sub
    ''' <summary>
    ''' Releases the phonebook handle and switches back to the standard layout before the form
    ''' position is saved through MyTools.
    ''' </summary>
    Private Sub frmSuche_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing
        ' Telefonbuchzeiger freigeben
        If hPhonebook Then
            Me.Cursor = Cursors.WaitCursor
            clsTelekom.TBExit(hPhonebook)
            hPhonebook = 0
        End If

        If MyExpanded Then
            ' Calls the standard-button handler directly; it also clears the extended fields.
            btnStandard_Click(btnStandard, New EventArgs)
        End If

        MyTools.FormPositionSpeichern(Me)
        MyTools = Nothing
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Appends the selected address to the log file as 29 lines in a fixed order, then closes the
    ''' form. Empty or unset values still write an empty line, so the reader can rely on each
    ''' field's line number.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Logfile erzeugen
        Dim WDWriteFile As IO.StreamWriter
        Dim WDTempPath As String
        Dim WDLogFile As String

        If grdAdressen.SelectedRows.Count = 0 Then
            MessageBox.Show("Bitte wählen Sie eine Adresse zur Übernahme aus.", "Adresse übernehmen", MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
            Exit Sub
        End If

        WDTempPath = PathHelper.GetTempPath()

        If Not IO.Directory.Exists(WDTempPath) Then
            IO.Directory.CreateDirectory(WDTempPath)
        End If

        ' For example, WDThreadID "123" gives "<temp>\Telefonbuch123.log".
        WDLogFile = WDTempPath & "\Telefonbuch" & WDThreadID & ".log"
        ' Append mode with the system default encoding: an existing file with the same name grows
        ' instead of being replaced.
        WDWriteFile = New IO.StreamWriter(WDLogFile, True, System.Text.Encoding.Default)
        Try
            ' Grid row 0 maps to Adressen(1), because the collection index starts at 1.
            With CType(Adressen(grdAdressen.SelectedRows(0).Index + 1), clsAnschluss)
                WDWriteFile.WriteLine(.Nachname)
                WDWriteFile.WriteLine(.Vorname)
                WDWriteFile.WriteLine(.Namenszusatz)
                WDWriteFile.WriteLine(.Beruf)

                WDWriteFile.WriteLine(.Verbindungswort12)
                WDWriteFile.WriteLine(.Nachname2)
                WDWriteFile.WriteLine(.Vorname2)
                WDWriteFile.WriteLine(.Namenszusatz2)
                WDWriteFile.WriteLine(.Beruf2)
                WDWriteFile.WriteLine(.Verbindungswort23)
                WDWriteFile.WriteLine(.Nachname3)
                WDWriteFile.WriteLine(.Vorname3)
                WDWriteFile.WriteLine(.Namenszusatz3)
                WDWriteFile.WriteLine(.Beruf3)

                WDWriteFile.WriteLine(.WeitererText)
                WDWriteFile.WriteLine(.Strasse)
                WDWriteFile.WriteLine(.Hausnummer)
                WDWriteFile.WriteLine(.PLZ)
                WDWriteFile.WriteLine(.Ort)
                WDWriteFile.WriteLine(.Vorwahl)
                WDWriteFile.WriteLine(.Rufnummer)
                WDWriteFile.WriteLine(.Vorwahl2)
                WDWriteFile.WriteLine(.Rufnummer2)
                WDWriteFile.WriteLine(.VorwahlFax)
                WDWriteFile.WriteLine(.Faxnummer)
                WDWriteFile.WriteLine(.VorwahlMobil)
                WDWriteFile.WriteLine(.Mobilnummer)
                WDWriteFile.WriteLine(.Mail)
                WDWriteFile.WriteLine(.Homepage)
            End With
            WDWriteFile.Flush()
        Finally
            ' The Finally block closes the file even if a write throws.
            WDWriteFile.Close()
        End Try

        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the form without blocking the caller.
    ''' </summary>
    Public Sub ShowMe()
        Me.Show()
    End Sub

    ''' <summary>
    ''' Reads the command line. A first argument of "0" puts the second argument into txtTelNr and
    ''' starts the number search through TimerStart. With three or more arguments, the radius-search
    ''' fields are only pre-filled. Without arguments the OK button is hidden, so no log file is
    ''' written.
    ''' </summary>
    Private Sub frmSuche_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'die anderen Suchformulare können eine fertig vorgegebene Suche starten !

        If My.Application.CommandLineArgs.Count > 0 Then
            WDThreadID = My.Application.CommandLineArgs.Item(0)
            'Begriff suchen ...
            If WDThreadID = "0" Then
                txtTelNr.Text = My.Application.CommandLineArgs.Item(1)
                TimerStart.Enabled = True   'ist notwendig, um frmSuche zuerst anzuzeigen (sonst "Keine Sende-/Empfangseinheit ..." Fehler)
            ElseIf My.Application.CommandLineArgs.Count > 2 Then
                'Umkreissuche
                txtUmkreisStrasse.Text = My.Application.CommandLineArgs.Item(1)
                txtUmkreisPLZ.Text = My.Application.CommandLineArgs.Item(2)
            End If
        Else
            ' Telefon-Buch so nicht beginnen!!!
            btnOK.Visible = False
        End If

        ' ProgrammName is set before FormPositionLaden is called.
        MyTools.ProgrammName = "CodexTelefonbuchCD"
        MyTools.FormPositionLaden(Me, Me.Width, Me.Height)

    End Sub

    ''' <summary>
    ''' Number search: the name, Ort and PLZ are cleared and the standard layout is restored, which
    ''' also clears the extended fields. Only txtTelNr is left, so Search takes its direct-number
    ''' branch.
    ''' </summary>
    Private Sub btnRufnummer_Click(sender As Object, e As EventArgs) Handles btnRufnummer.Click
        Init()
        Me.txtName.Text = ""
        Me.txtOrt.Text = ""
        Me.txtPLZ.Text = ""
        btnStandard_Click(btnStandard, New EventArgs)
        Search()
    End Sub

    ''' <summary>
    ''' Resets every search field and the results. The radius-search fields are not touched.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        Me.txtTelNr.Text = ""
        Me.txtName.Text = ""
        Me.txtOrt.Text = ""
        Me.txtPLZ.Text = ""

        Me.txtBeruf.Text = ""
        Me.cmbNummer.SelectedIndex = 0
        Me.txtNummer.Text = ""
        Me.txtVorname.Text = ""
        Me.cmbPLZ.SelectedIndex = 0
        Me.txtPLZ2.Text = ""
        Me.txtStrasse.Text = ""
        ' Adressen is Nothing until Init has run once.
        If Adressen IsNot Nothing Then
            Adressen.Clear()
        End If
        Me.grdAdressen.DataSource = Nothing
        lblFehler.Text = ""
        Me.txtTelNr.Focus()
    End Sub

    ''' <summary>
    ''' Radius search: TelNr, Ort and PLZ are cleared, but the name, first name and other entries
    ''' still narrow the search.
    ''' </summary>
    Private Sub btnUmkreis_Click(sender As Object, e As EventArgs) Handles btnUmkreis.Click
        Init()
        Me.txtTelNr.Text = ""
        Me.txtOrt.Text = ""
        Me.txtPLZ.Text = ""
        Search(True)
    End Sub

    ''' <summary>
    ''' Shows the extended panel and hides the standard PLZ field. Its text is copied into txtPLZ2,
    ''' and because Search prefers txtPLZ2, an entered PLZ still applies.
    ''' </summary>
    Private Sub btnExpand_Click(sender As Object, e As EventArgs) Handles btnExpand.Click
        Me.panErweitert.Visible = True
        panStandard.Refresh()

        MyExpanded = True
        btnExpand.Visible = False
        btnStandard.Visible = True
        btnSearch.Visible = False
        Me.lblPLZ.Visible = False
        Me.txtPLZ.Visible = False

        Me.cmbNummer.SelectedIndex = 0
        Me.cmbPLZ.SelectedIndex = 0
        Me.txtPLZ2.Text = Me.txtPLZ.Text

    End Sub

    ''' <summary>
    ''' Restores the standard layout and clears every extended field, including txtPLZ2, so hidden
    ''' values can't affect Search and it falls back to txtPLZ.
    ''' </summary>
    Private Sub btnStandard_Click(sender As Object, e As EventArgs) Handles btnStandard.Click
        Me.panErweitert.Visible = False
        MyExpanded = False

        btnExpand.Visible = True
        btnStandard.Visible = False
        btnSearch.Visible = True
        Me.lblPLZ.Visible = True
        Me.txtPLZ.Visible = True

        Me.txtBeruf.Text = ""
        Me.cmbNummer.SelectedIndex = 0
        Me.txtNummer.Text = ""
        Me.txtVorname.Text = ""
        Me.cmbPLZ.SelectedIndex = 0
        Me.txtPLZ2.Text = ""
        Me.txtStrasse.Text = ""

    End Sub

    ''' <summary>
    ''' Enter starts a number search. AcceptButton is cleared on each key, so once the user types
    ''' here after a result list, Enter no longer reaches the OK button.
    ''' </summary>
    Private Sub txtTelNr_KeyDown(sender As Object, e As KeyEventArgs) Handles txtTelNr.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnRufnummer_Click(btnRufnummer, New EventArgs)
        End If

        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' Enter in Ort starts the same search as the search button.
    ''' </summary>
    Private Sub txtOrt_KeyDown(sender As Object, e As KeyEventArgs) Handles txtOrt.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSearch_Click(btnSearch, New EventArgs)
        End If

        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' Enter in the standard PLZ field starts a normal search.
    ''' </summary>
    Private Sub txtPLZ_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPLZ.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnSearch_Click(btnSearch, New EventArgs)
        End If

        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' Enter in the radius PLZ field starts a radius search.
    ''' </summary>
    Private Sub txtUmkreisPLZ_KeyDown(sender As Object, e As KeyEventArgs) Handles txtUmkreisPLZ.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnUmkreis_Click(btnUmkreis, New EventArgs)
        End If

        Me.AcceptButton = Nothing
    End Sub

    ''' <summary>
    ''' One-shot timer: it is disabled first so the pre-filled number search runs only once.
    ''' </summary>
    Private Sub TimerStart_Tick(sender As Object, e As EventArgs) Handles TimerStart.Tick
        TimerStart.Enabled = False
        btnRufnummer_Click(Me, New EventArgs)
    End Sub
End Class
