' Edits one RTF text module at a time in a TX Text Control editor, chosen by search term from a
' list that DataSource loads for the current start type. At startup, Loaded reads the command line
' into AppSettings through GetCommandLineArgs. It then calls InitControls, which needs StartTyp,
' Quelle and DefaultText to already be set. Choosing a search term raises SelectionChanged, which
' loads that text's RTF, while every editor change sets _DocumentChanged. Switching texts,
' switching text types through the hyperlinks, and closing the window all check that flag and
' route through DocumentChanged and SaveRTFText, which store into the project when a PrjRepNr is
' active and otherwise into master data. Toolbar commands re-query CanExecute whenever the editor
' changes, gets focus or moves its caret.
Imports System.ComponentModel
Imports System.Web
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows
Imports Telerik.Windows.Controls

Partial Public Class Main
    Inherits Window

    ''' <summary>
    ''' True once the editor raises Changed; cleared after every load, save, delete or discard.
    ''' Because LoadRTFText clears it in its Finally block after the load, a freshly loaded text
    ''' does not count as edited.
    ''' </summary>
    Private _DocumentChanged As Boolean = False

#Region "Initialisierung"
    '/// <summary>
    '/// Main()
    '/// </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Zusatzfunktionen"
    Private Sub AddEventHandler()
    End Sub

    ''' <summary>
    ''' Inserts the chosen data field at the caret as a placeholder wrapped in Chr(171) and
    ''' Chr(187). For example, choosing "Datum" inserts the name Datum between those two characters.
    ''' Only "Datumsberechnung" gets a pre-filled argument, so it becomes Datumsberechnung(+0)
    ''' between the same characters.
    ''' </summary>
    Private Sub DatenfeldEinfügen()
        Try
            'Datenfeld in Text einfügen
            TXControlMain.Focus()

            'Wenn in Datumsberechnung Textmarke mit aktuellem Datum einfügen
            Dim strText As String = ""
            ' SelectedItem is not checked here; the DropDownClosed handler only calls this method
            ' after making sure an item is selected.
            If radcboDatenfeld.SelectedItem.ToString = "Datumsberechnung" Then
                strText = Chr(171) & "Datumsberechnung(+0)" & Chr(187)
            Else
                strText = Chr(171) & radcboDatenfeld.SelectedItem.ToString & Chr(187)
            End If

            'Textmarke in Textparts einfügen
            Dim stxtItemPartAct As TXTextControl.IFormattedText = TXControlMain.TextParts.GetItem()
            If stxtItemPartAct IsNot Nothing Then
                stxtItemPartAct.Selection.Text = strText
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in MainWindow.DatenfeldEinfügen", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Asks whether unsaved edits should be stored. Cancel discards them and returns Canceled; a
    ''' successful save returns Saved; a failed save or an exception returns Error and leaves
    ''' _DocumentChanged set. Callers stop their own action only on Error, so both Saved and
    ''' Canceled let the switch or close go ahead.
    ''' </summary>
    Private Function DocumentChanged(ByVal pRTF As RTFText) As EnumDocumentChanged
        ' Preset so that an exception reaching the Catch still returns Error to the caller.
        DocumentChanged = EnumDocumentChanged.Error
        Try
            Dim result As MessageBoxResult
            Dim buttons As MessageBoxButton
            Dim mesg As String

            'Erzeuge Messagebox mit Optionen JA/OK, NEIN, ABBRECHEN
            buttons = If(String.IsNullOrEmpty(AppSettings.PrjRepNr), MessageBoxButton.OKCancel, MessageBoxButton.YesNoCancel)
            ' The wording follows the buttons. With PrjRepNr "P123" the lines read "JA - Im
            ' Projekt speichern" and "NEIN - Im Stamm speichern". With no project there is only
            ' "OK - Im Stamm speichern", because OKCancel offers no No button.
            mesg = "Sie haben Änderungen vorgenommen. Sollen diese jetzt gespeichert werden?" & vbCrLf
            mesg = mesg & If(String.IsNullOrEmpty(AppSettings.PrjRepNr), "OK", "JA") & " - Im " & If(String.IsNullOrEmpty(AppSettings.PrjRepNr), "Stamm", "Projekt") & " speichern" & vbCrLf
            If Not String.IsNullOrEmpty(AppSettings.PrjRepNr) Then mesg = mesg & "NEIN - Im Stamm speichern" & vbCrLf
            mesg = mesg & "ABBRECHEN - Änderungen verwerfen"

            result = MessageBox.Show(mesg, _
                                     "Änderungen übernehmen...", _
                                     buttons, _
                                     MessageBoxImage.Question)

            'ABBRECHEN - Änderungen verwerfen
            If result = MessageBoxResult.Cancel Then
                ' Discarding only clears the flag; the editor still holds the edited text until
                ' the caller loads or clears something else.
                _DocumentChanged = False
                Return EnumDocumentChanged.Canceled
            End If

            ' Im Stamm speichern, wenn kein Projekt aktiv oder Projekt aktiv aber ich nicht projektspezifisch sondern im Stamm speichern möchte
            Dim pbolProject As Boolean = If(result = MessageBoxResult.No, False, Not String.IsNullOrEmpty(AppSettings.PrjRepNr))
            ' Project storage is used only for Yes with a project active. No gives False, and so
            ' does OK without a project, because PrjRepNr is empty there. If no text is selected,
            ' SaveRTFText shows a hint and returns False, so this returns Error.
            If Not SaveRTFText(pRTF, pbolProject) Then Return EnumDocumentChanged.Error

            _DocumentChanged = False
            Return EnumDocumentChanged.Saved

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.DocumentChanged()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Reads the process arguments as NAME=VALUE pairs, matched by name prefix and without regard
    ''' to case. Each value is cut after the first "=". Unknown names, and values outside the fixed
    ''' lists, are ignored. After the loop, the collected settings are checked as a whole, and any
    ''' failed check ends the program.
    ''' </summary>
    Private Sub GetCommandLineArgs()
        Try
            'Lese übergebene Start-Parameter
            AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.Undefined
            For Each arg As String In Environment.GetCommandLineArgs()
                ' Upper-casing here means every stored free-text value (StartTyp, DefaultText,
                ' PrjRepNr, SubunternehmerNr) is stored in upper case. For example,
                ' "defaulttext=Standard" leaves DefaultText as "STANDARD".
                arg = arg.Trim.ToUpper
                Select Case True
                    ' Select Case True takes the first case whose prefix matches. Without an "=",
                    ' IndexOf gives -1, so Substring(0) keeps the whole argument as the value, and
                    ' the value lists below then reject it.
                    Case arg.Trim.ToUpper.StartsWith("QUELLE")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        arg = arg.Trim.Substring(arg.IndexOf("=") + 1).Trim
                        'Wertzuweisung validieren und Option setzen
                        Select Case arg.Trim.ToUpper
                            ' Only these four values change Quelle; any other value leaves Quelle
                            ' as it was before.
                            Case "PROJEKT"
                                AppSettings.Quelle = "PROJEKT"
                            Case "PROJEKTNACHTRAG"
                                AppSettings.Quelle = "PROJEKTNACHTRAG"
                            Case "BESTELLUNG"
                                AppSettings.Quelle = "BESTELLUNG"
                            Case "REPARATUR"
                                AppSettings.Quelle = "REPARATUR"
                        End Select

                    Case arg.Trim.ToUpper.StartsWith("KATEGORIE")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        arg = arg.Trim.Substring(arg.IndexOf("=") + 1).Trim
                        'Wertzuweisung validieren und Option setzen
                        Select Case arg.Trim.ToUpper
                            ' Seven categories are accepted here, although the error message below
                            ' names only three of them.
                            Case "ANGEBOT"
                                AppSettings.Kategorie = "ANGEBOT"
                            Case "AUFTRAGSBESTÄTIGUNG"
                                AppSettings.Kategorie = "AUFTRAGSBESTÄTIGUNG"
                            Case "RECHNUNG"
                                AppSettings.Kategorie = "RECHNUNG"
                            Case "BESTELLUNG"
                                AppSettings.Kategorie = "BESTELLUNG"
                            Case "ANFRAGE"
                                AppSettings.Kategorie = "ANFRAGE"
                            Case "SUBUNTERNEHMER"
                                AppSettings.Kategorie = "SUBUNTERNEHMER"
                            Case "REPARATUR"
                                AppSettings.Kategorie = "REPARATUR"
                        End Select
                    Case arg.Trim.ToUpper.StartsWith("FIRMENNR")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        arg = arg.Trim.Substring(arg.IndexOf("=") + 1).Trim
                        'Wertzuweisung validieren und Option setzen
                        Dim firmnr As Integer = 0
                        ' The number is zero-padded to three digits: "7" becomes "007", while
                        ' "1234" stays "1234". A non-numeric value leaves FirmenNr unchanged.
                        If Integer.TryParse(arg, firmnr) Then AppSettings.FirmenNr = firmnr.ToString("000")

                    ' If the argument appears more than once, the last one wins, and an unknown
                    ' value turns the type back to Undefined.
                    Case arg.Trim.ToUpper.StartsWith("DATABASETYP")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        arg = arg.Substring(arg.IndexOf("=") + 1).Trim
                        'Wertzuweisung validieren und Option setzen
                        If arg.ToUpper = "SQL" Then
                            AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL
                        ElseIf arg.ToUpper = "JET" Then
                            AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET
                        Else
                            AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.Undefined
                        End If

                    ' StartTyp is taken as given, without validation here. GetSuchbegriffe and
                    ' SetTitel do nothing for values they do not know, and the only check below
                    ' concerns the subcontractor types.
                    Case arg.Trim.ToUpper.StartsWith("STARTTYP")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        AppSettings.StartTyp = arg.Substring(arg.IndexOf("=") + 1).Trim

                    Case arg.Trim.ToUpper.StartsWith("DEFAULTTEXT")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        AppSettings.DefaultText = arg.Substring(arg.IndexOf("=") + 1).Trim

                    ' The first character of PrjRepNr is read elsewhere as "P" or "R" to choose
                    ' project or repair folders; GetSuchbegriffe shows the rest of the string.
                    Case arg.Trim.ToUpper.StartsWith("PRJREPNR")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        AppSettings.PrjRepNr = arg.Substring(arg.IndexOf("=") + 1).Trim

                    Case arg.Trim.ToUpper.StartsWith("SUBUNTERNEHMERNR")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        AppSettings.SubunternehmerNr = arg.Substring(arg.IndexOf("=") + 1).Trim

                    ' An empty value gives 0. A non-numeric value makes CInt throw, and the catch
                    ' below ends the program.
                    Case arg.Trim.ToUpper.StartsWith("NACHTRAGNR")
                        'Wertzuweisung bereinigen (Anführungszeichen, ...)
                        If arg.Substring(arg.IndexOf("=") + 1).Trim.Length = 0 Then AppSettings.NachtragNr = 0 Else AppSettings.NachtragNr = CInt(arg.Substring(arg.IndexOf("=") + 1).Trim)
                End Select
            Next

            'Startoption validieren
            Dim bolStartParamOK As Boolean = True
            ' Kategorie is still Nothing when no KATEGORIE argument set one of the accepted
            ' values.
            If IsNothing(AppSettings.Kategorie) Then
                MessageBox.Show("Ungültige Kategorie." & vbCrLf & _
                                "('Angebot', 'Auftragsbestätigung' oder 'Rechnung')." & vbLf & _
                                "Bitte überprüfen Sie den Übergabeparameter 'Kategorie'.", _
                                "Fehler Startparameter...", _
                                MessageBoxButton.OK, MessageBoxImage.Error)
                bolStartParamOK = False
            End If

            ' Reached when DATABASETYP was missing or held something other than SQL or JET.
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.Undefined Then
                MessageBox.Show("Ungültige oder fehlende Datenbankdefinition." & vbLf & _
                                "Bitte überprüfen Sie den Übergabeparameter 'DatabaseTyp'.", _
                                "Fehler Startparameter...", _
                                MessageBoxButton.OK, MessageBoxImage.Error)
                bolStartParamOK = False
            End If

            ' The subcontractor start types need a SubunternehmerNr argument.
            If (AppSettings.StartTyp = "ANSCHREIBENSUB" Or AppSettings.StartTyp = "SCHLUSSTEXTSUB") And IsNothing(AppSettings.SubunternehmerNr) Then
                MessageBox.Show("fehlender Übergabeparameter. " & vbLf & _
                                "Bitte überprüfen Sie den Übergabeparameter 'SubunternehmerNr'.", _
                                "Fehler Startparameter...", _
                                MessageBoxButton.OK, MessageBoxImage.Error)
                bolStartParamOK = False
            End If

            ' Together with the check above, this ties the two values: category SUBUNTERNEHMER
            ' allows only ANSCHREIBENSUB and SCHLUSSTEXTSUB, and those start types then need a
            ' SubunternehmerNr. Every check runs, so the user sees each failing message before the
            ' program ends.
            If AppSettings.Kategorie = "SUBUNTERNEHMER" Then
                If Not (AppSettings.StartTyp = "ANSCHREIBENSUB" Or AppSettings.StartTyp = "SCHLUSSTEXTSUB") Then
                    MessageBox.Show("falscher Übergabeparameter. " & vbLf & _
                                    "Bitte überprüfen Sie den Übergabeparameter 'Starttyp'." & vbCrLf & _
                                    "Zulässige Werte bei Kategorie 'SUBUNTERNEHMER': 'ANSCHREIBENSUB', 'SCHLUSSTEXTSUB'.", _
                                    "Fehler Startparameter...", _
                                    MessageBoxButton.OK, MessageBoxImage.Error)
                    bolStartParamOK = False
                End If
            End If

            ' End stops the process at once, so the window never initialises with invalid
            ' settings.
            If Not bolStartParamOK Then
                End
            End If

        Catch ex As Exception
            ' Any exception while parsing, such as a non-numeric NACHTRAGNR, also ends the program
            ' after the message.
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.GetCommandLineArgs()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            End
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the texts for a start type into the matching AppSettings list and binds that list to
    ''' the search-term box. Letter types share RTFTexteAnschreiben, and closing-text types share
    ''' RTFTexteSchlusstexte; an unknown type leaves the box's list as it was.
    ''' </summary>
    Private Sub GetSuchbegriffe(ByVal pstrTyp As String)
        Try
            'Lade Suchbegriffe
            Select Case pstrTyp
                Case "ANSCHREIBEN", "DECKBLATT", "ANSCHREIBENSUB"
                    AppSettings.RTFTexteAnschreiben = DataSource.GetDataSourceTexte(pstrTyp)
                    radcboSuchbegriff.ItemsSource = AppSettings.RTFTexteAnschreiben
                Case "SCHLUSSTEXT", "SCHLUSSTEXTSUB"
                    AppSettings.RTFTexteSchlusstexte = DataSource.GetDataSourceTexte(pstrTyp)
                    radcboSuchbegriff.ItemsSource = AppSettings.RTFTexteSchlusstexte
            End Select

            ' The label is reset on every call, so the project suffix is never appended twice.
            txbSuchbegriff.Text = "Suchbegriff:"
            If Not String.IsNullOrEmpty(AppSettings.PrjRepNr) Then
                ' TryCast gives Nothing when the box has no list of RTFText yet, and the suffix is
                ' then skipped.
                Dim Suchtext = TryCast(radcboSuchbegriff.ItemsSource, List(Of RTFText))
                If Not IsNothing(Suchtext) Then

                    ' The suffix is shown only if at least one loaded text is project-specific.
                    ' Mid drops the leading letter: PrjRepNr "P123" with Quelle PROJEKT gives " (*
                    ' = zu Prj. 123)", and "R45" with Quelle REPARATUR gives "Rep. 45".
                    If Not IsNothing(Suchtext.FirstOrDefault(Function(t) t.Projektspezifisch)) Then
                        Dim Kontext As String = If(AppSettings.Quelle = "REPARATUR", "Rep", "Prj")
                        Dim PrjRepNr As String = Mid(AppSettings.PrjRepNr, 2)
                        txbSuchbegriff.Text &= " (* = zu " & Kontext & ". " & PrjRepNr & ")"
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainTexte.GetSuchbegriffe()", _
                             "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the reusable text blocks. InitControls calls this only while AppSettings.Textbausteine
    ''' is still Nothing. The selection is cleared so that closing the dropdown without a choice
    ''' inserts nothing.
    ''' </summary>
    Private Sub GetTextbausteine()
        Try
            AppSettings.Textbausteine = DataSource.GetDataSourceTextbausteine()
            radcboTextbaustein.ItemsSource = AppSettings.Textbausteine
            radcboTextbaustein.SelectedItem = Nothing

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainTexte.GetTextbausteine()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the window in a fixed order: font box, data fields, an empty editor, the search
    ''' terms and the initial text, the title, the text blocks, and then the page layout. The font
    ''' part runs outside the Try, so an exception there reaches the Loaded handler's own Catch.
    ''' </summary>
    Private Sub InitControls()
        ''Schrifttyp und Größe festlegen
        radcboFonts.ItemsSource = System.Windows.Media.Fonts.SystemFontFamilies
        'Standard-Schrifttyp bekannt? Nein, dann in Systemschrifttype suchen.
        For Each objFont As Object In radcboFonts.Items
            ' Font families are matched by their display name; if the stored default is not
            ' installed, the first family in the list is selected.
            If objFont.ToString = My.Settings.DefaultFontName Then
                radcboFonts.SelectedItem = objFont
                Exit For
            End If
        Next

        'Standard-Schrifttyp nicht in der Systemschrifttype gefunden?
        If IsNothing(radcboFonts.SelectedItem) Then
            radcboFonts.SelectedIndex = 0
        End If

        Try
            'Datenfelder festlegen
            Dim objListe As New List(Of String)

            ' Purchase orders get a shorter field list of their own; every other source gets the
            ' general list below.
            If AppSettings.Quelle = "BESTELLUNG" Then
                objListe.Add("Ansprechpartner")
                objListe.Add("Anredezeile")
                objListe.Add("Datum")
                objListe.Add("Lieferanschrift")
                objListe.Add("Lieferdatum")
                objListe.Add("MeineBIC")
                objListe.Add("MeineIBAN")
                objListe.Add("MeineGlaeubigerID")

            Else
                With objListe
                    .Add("Adresse")
                    ' The customer-signature field is offered only when the text being edited is a
                    ' letter or a closing text.
                    If AppSettings.StartTyp = "ANSCHREIBEN" Or AppSettings.StartTyp = "SCHLUSSTEXT" Then
                        If AppSettings.Quelle <> "BESTELLUNG" Then
                            .Add("AnforderungKundenUnterschrift")
                        End If
                    End If

                    .Add("AngebotGueltig")
                    .Add("Anredezeile")
                    .Add("Ansprechpartner")
                    .Add("Auftraggeber-UStID")
                    .Add("Bauvorhaben")
                    .Add("Bearbeiter")
                    .Add("Brutto-Summe")
                    .Add("Datum")
                    .Add("Datumsberechnung")
                    .Add("Lieferdatum")
                    .Add("MeineBIC")
                    .Add("MeineIBAN")
                    .Add("MeineGlaeubigerID")
                    .Add("Mobil-Telefon1")
                    .Add("Mobil-Telefon2")
                    .Add("MWSt-Betrag")
                    .Add("Netto-Summe")
                    .Add("Projektbezeichnung")
                    .Add("ProjektbezeichnungRTF")
                    .Add("Projektnummer")
                    .Add("Rechnungsnummer")
                    .Add("Sachbearbeiter")
                    .Add("Seitenumbruch")
                    .Add("Variantenbezeichnung")
                    .Add("Wartungsprojektnummer")
                    ' The empty-page break field appears only for closing texts.
                    If AppSettings.StartTyp = "SCHLUSSTEXT" Then
                        .Add("SeitenumbruchLeereSeite")
                    End If
                End With
            End If

            ' The same list object is shared by AppSettings and the combo box.
            AppSettings.Datenfelder = objListe
            With radcboDatenfeld
                .ItemsSource = objListe
                .SelectedItem = Nothing
            End With

            'Lade Suchbegriffe
            LoadRTFText(Nothing)
            ' The LoadRTFText(Nothing) call just above hides the editor and its button bar and
            ' shows the hint, until a text gets selected.
            GetSuchbegriffe(AppSettings.StartTyp)

            'Den zu ladenden Suchbegriff festlegen
            Dim Suchtext = TryCast(radcboSuchbegriff.ItemsSource, List(Of RTFText))
            Dim Item As RTFText = Nothing
            If Not IsNothing(Suchtext) Then
                ' A project-specific text takes priority. Only when there is none is the text
                ' whose search term matches DefaultText chosen, with both sides upper-cased before
                ' comparing.
                Item = Suchtext.Find(Function(t) t.Projektspezifisch = True)
            End If
            If IsNothing(Item) And Not IsNothing(AppSettings.DefaultText) Then
                Item = Suchtext.Find(Function(t) t.Suchbegriff.ToUpper = AppSettings.DefaultText.ToUpper)
            End If
            ' Setting SelectedItem raises SelectionChanged, which is what actually loads the
            ' chosen RTF into the editor.
            radcboSuchbegriff.SelectedItem = Item
            SetTitel(AppSettings.StartTyp)

            'Wenn mit Deckblatt, dann Wechsel zum Architektenanschreiben zeigen, wenn nicht ganz verbergen.
            txbWechselArchitektenAnschreiben.Visibility = If(AppSettings.MitDeckBlatt, Visibility.Visible, Visibility.Hidden)

            'Lade die Textbausteine zum Kategorietyp, wenn nicht schon erfolgt
            If IsNothing(AppSettings.Textbausteine) Then GetTextbausteine()

            'Dokument definieren
            With TXControlMain
                ' Page layout in millimetres: 5 mm side margins and a page width of 180 mm.
                ' LoadRTFText applies the same values again after each load, so that a loaded text
                ' is laid out the same way.
                .PageUnit = TXTextControl.MeasuringUnit.Millimeter
                .PageMargins.Left = 5
                .PageMargins.Right = 5
                .PageSize.Width = 180
            End With


            'Theme übernehmen
            radmnuMain.Background = stpHeader.Background

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainTexte.InitControls()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the editor depending on whether a text is given, and loads that text's RTF.
    ''' Nothing only hides the editor and shows the hint, then returns True. An exception during
    ''' loading puts a fixed RTF literal into the editor and returns False. Either way, the wait
    ''' cursor is removed and the changed flag is cleared.
    ''' </summary>
    Private Function LoadRTFText(ByVal pRTFText As RTFText) As Boolean
        LoadRTFText = False
        Try
            Me.Cursor = Cursors.Wait
            stpTXControlButtonBar.Visibility = If(IsNothing(pRTFText), Visibility.Hidden, Visibility.Visible)
            dopTXControlMain.Visibility = If(IsNothing(pRTFText), Visibility.Hidden, Visibility.Visible)
            txtSuchbegriffHinweis.Visibility = If(IsNothing(pRTFText), Visibility.Visible, Visibility.Collapsed)

            Dim strText As String
            If Not IsNothing(pRTFText) Then
                With TXControlMain
                    strText = pRTFText.RTFText
                    ' The page settings are set after Load, so they win over any page settings
                    ' carried in the loaded RTF.
                    .Load(strText, TXTextControl.StringStreamType.RichTextFormat)
                    .PageUnit = TXTextControl.MeasuringUnit.Millimeter
                    .PageMargins.Left = 5
                    .PageMargins.Right = 5
                    .PageSize.Width = 180

                    .Focus()
                End With
            End If
            LoadRTFText = True
        Catch ex As Exception
            ' After a failed load the editor gets this fixed RTF instead, and the result stays
            ' False.
            TXControlMain.Load("{\rtf1\ansi\ansicpg1252\uc1\deff0{\fonttbl{\f0\fnil\fcharset0\fprq2 Arial;}{\f1\fswiss\fcharset0\fprq2 Arial;}{\f2\froman\fcharset2\fprq2 Symbol;}}{\colortbl;}{\stylesheet{\s0\itap0\nowidctlpar\f0\fs24 [Normal];}{\*\cs10\additive Default Paragraph Font;}}{\*\generator TX_RTF32 18.0.541.501;}\paperw10206\paperh15840\margl283\margt1440\margr283\margb1440\deftab1134\widowctrl\lytexcttp\formshade\sectd\headery720\footery720\pgwsxn12240\pghsxn15840\marglsxn150\margtsxn1440\margrsxn2700\margbsxn1440\pgbrdropt32\pard\itap0\nowidctlpar\plain\f1\fs20\par }", TXTextControl.StringStreamType.RichTextFormat)
        Finally
            Me.Cursor = Nothing
            ' Cleared after the load, so Changed events raised by the load itself do not mark the
            ' text as edited.
            _DocumentChanged = False
        End Try

    End Function

    ''' <summary>
    ''' Assigning a spell checker name to the control starts loading the dictionary. The hint is
    ''' shown before that and hidden in Finally, even when loading fails. The inner exception's
    ''' message is added to the error text because it often carries the cause.
    ''' </summary>
    Private Sub LoadSpellCheckerDictionary()
        Try
            'Inform user that dictionary is loading
            ShowHideSpellCheckDictLoadHint(True)

            'Lade aktuelles Wörterbuch
            TXControlMain.SpellChecker = "TXSpellCheckerMain"

        Catch ex As Exception
            Dim mesg As String = "Fehler: " & ex.Message
            If Not IsNothing(ex.InnerException) Then mesg &= vbCrLf & ex.InnerException.Message
            mesg &= " in Modul:Main.LoadSpellCheckerDictionary()"
            MessageBox.Show(mesg, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ShowHideSpellCheckDictLoadHint(False)
        End Try
    End Sub

    ''' <summary>
    ''' Called through the dispatcher from ShowHideSpellCheckDictLoadHint to force layout of the
    ''' hyperlink panel.
    ''' </summary>
    Private Sub RefreshHyperlinks()
        stpHyperlinks.UpdateLayout()
    End Sub

    ''' <summary>
    ''' The same forced layout for the panel that announces the dictionary load.
    ''' </summary>
    Private Sub RefreshWörterbuchLaden()
        stpWörterbuchLaden.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Maximises the window to measure the available area, then restores it at 950 wide and 90% of
    ''' that height, centred. For example, with a maximised size of 1920 by 1040 the result is 950
    ''' by 936, with Left (1920 - 950) / 2 = 485 and Top (1040 - 936) / 2 = 52.
    ''' </summary>
    Private Sub ResizeScreen()
        Try
            Dim dblHeight As Double
            Dim dblWidth As Double

            ' The size is read while the window is maximised, so dblWidth and dblHeight describe
            ' the usable screen area for centring.
            WindowState = WindowState.Maximized
            dblHeight = Me.ActualHeight
            dblWidth = Me.ActualWidth

            Me.Width = 950
            Me.Height = Me.ActualHeight * 0.9
            WindowState = WindowState.Normal

            Left = (dblWidth - Me.Width) / 2
            Top = (dblHeight - Me.Height) / 2

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.ResizeScreen()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Serializes the current editor content into pRTF.RTFText and writes it via DataSource: to the
    ''' project when pbolPrjSpez is True, otherwise to master data. Returns False when no text is
    ''' selected or writing throws.
    ''' </summary>
    Private Function SaveRTFText(ByVal pRTF As RTFText, ByVal pbolPrjSpez As Boolean) As Boolean
        ' Preset to False, so every exit before the write, including the hint for a missing
        ' selection, reports failure to the caller.
        SaveRTFText = False

        Try
            If IsNothing(pRTF) Then
                MessageBox.Show("Bitte wählen Sie einen Suchbegriff aus.", "Speichern...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Function
            End If

            'Neuen Inhalt refresh in Textfeld schreiben
            Dim strText As String = String.Empty
            ' pRTF.RTFText is overwritten before the write, so the in-memory text holds the new content
            ' even if the write fails.
            TXControlMain.Save(strText, TXTextControl.StringStreamType.RichTextFormat)
            pRTF.RTFText = strText

            ' pRTF is the object held in the combo box list, so the list already carries the new
            ' RTF whether or not the caller reloads it.
            DataSource.SetDataAnschreibenSchlusstext(pRTF, pbolPrjSpez)
            SaveRTFText = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.SaveRTFText()", _
                             "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Creates an unsaved text module with the given search term and a fixed starting RTF, adds it
    ''' to the list for the current start type, and selects it. The duplicate check ignores case and
    ''' surrounding spaces in the new name. It covers only ANSCHREIBEN and SCHLUSSTEXT, so the other
    ''' start types accept repeated names. Nothing is written until the text is saved.
    ''' </summary>
    Private Sub SetNewSuchbegriff(ByVal pstrSuchbegriff As String)
        Try
            'Neuen Datensatz anlegen
            'Prüfung ob bereits vorhanden
            Dim bolDoppelt As Boolean = False
            If AppSettings.StartTyp = "ANSCHREIBEN" Then
                If Not IsNothing(AppSettings.RTFTexteAnschreiben.Find(Function(t) t.Suchbegriff.ToUpper = pstrSuchbegriff.Trim.ToUpper)) Then
                    bolDoppelt = True
                End If

            ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Then
                If Not IsNothing(AppSettings.RTFTexteSchlusstexte.Find(Function(t) t.Suchbegriff.ToUpper = pstrSuchbegriff.Trim.ToUpper)) Then
                    bolDoppelt = True
                End If

            End If

            If bolDoppelt Then
                MessageBox.Show("Text: " & pstrSuchbegriff & " wurde bereits angelegt." & vbCrLf & _
                                "Bitte wählen Sie einen anderen Suchbegriff aus.", _
                                "Prüfe Suchbegriff...", _
                                MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub

            End If

            Dim neuerText As New RTFText
            ' This starting RTF is the same literal that LoadRTFText falls back to.
            neuerText.RTFText = "{\rtf1\ansi\ansicpg1252\uc1\deff0{\fonttbl{\f0\fnil\fcharset0\fprq2 Arial;}{\f1\fswiss\fcharset0\fprq2 Arial;}{\f2\froman\fcharset2\fprq2 Symbol;}}{\colortbl;}{\stylesheet{\s0\itap0\nowidctlpar\f0\fs24 [Normal];}{\*\cs10\additive Default Paragraph Font;}}{\*\generator TX_RTF32 18.0.541.501;}\paperw10206\paperh15840\margl283\margt1440\margr283\margb1440\deftab1134\widowctrl\lytexcttp\formshade\sectd\headery720\footery720\pgwsxn12240\pghsxn15840\marglsxn150\margtsxn1440\margrsxn2700\margbsxn1440\pgbrdropt32\pard\itap0\nowidctlpar\plain\f1\fs20\par }"
            neuerText.Suchbegriff = pstrSuchbegriff
            ' IstNeu marks the text as existing only in memory; deleting it skips the database,
            ' and SelectionChanged re-adds it after a list reload.
            neuerText.IstNeu = True

            ' The new name is also stored as AppSettings.DefaultText.
            AppSettings.DefaultText = pstrSuchbegriff

            If AppSettings.StartTyp = "ANSCHREIBEN" Or AppSettings.StartTyp = "DECKBLATT" Or AppSettings.StartTyp = "ANSCHREIBENSUB" Then
                AppSettings.RTFTexteAnschreiben.Add(neuerText)
                radcboSuchbegriff.ItemsSource = AppSettings.RTFTexteAnschreiben
            ElseIf AppSettings.StartTyp = "SCHLUSSTEXT" Or AppSettings.StartTyp = "SCHLUSSTEXTSUB" Then
                AppSettings.RTFTexteSchlusstexte.Add(neuerText)
                radcboSuchbegriff.ItemsSource = AppSettings.RTFTexteSchlusstexte
            End If

            ' Selecting the new item raises SelectionChanged, which finds it in the list and loads
            ' its starting RTF.
            radcboSuchbegriff.SelectedItem = neuerText
            TXControlMain.Focus()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.SetNewSuchbegriff()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the window title for the start type, enables all three switch links, and then disables
    ''' the link for the type already shown. An unknown type keeps the old title and leaves all
    ''' links enabled.
    ''' </summary>
    Private Sub SetTitel(ByVal pstrTyp As String)
        Try
            hypWechselAnschreiben.IsEnabled = True
            hypWechselSchlußtext.IsEnabled = True
            hypWechselArchitektenAnschreiben.IsEnabled = True

            Select Case pstrTyp
                Case "ANSCHREIBEN"
                    Title = "Bearbeitung Anschreiben..."
                    hypWechselAnschreiben.IsEnabled = False
                Case "ANSCHREIBENSUB"
                    Title = "Bearbeitung Anschreiben Subunternehmer..."
                    hypWechselAnschreiben.IsEnabled = False
                Case "SCHLUSSTEXT"
                    Title = "Bearbeitung Schlußtext..."
                    hypWechselSchlußtext.IsEnabled = False
                Case "SCHLUSSTEXTSUB"
                    Title = "Bearbeitung Schlußtext Subunternehmer..."
                    hypWechselSchlußtext.IsEnabled = False
                Case "DECKBLATT"
                    Title = "Bearbeitung Architekten Anschreiben..."
                    hypWechselArchitektenAnschreiben.IsEnabled = False

            End Select

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:MainTexte.SetTitel()", _
                             "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Blendet den Hinweis zum Laden des Wörterbuchs ein oder aus.
    ''' </summary>
    ''' <param name="pbolShow"></param>
    ''' <remarks></remarks>
    Private Sub ShowHideSpellCheckDictLoadHint(ByVal pbolShow As Boolean)
        Try
            'Hyperlinks
            With stpHyperlinks
                .Visibility = If(pbolShow, Visibility.Collapsed, Visibility.Visible)
                ' Invoke waits until the dispatcher reaches Background priority, so pending layout
                ' and render work runs first. This lets the visibility change show on screen
                ' before the dictionary load blocks the thread.
                .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshHyperlinks), Windows.Threading.DispatcherPriority.Background, Nothing)
            End With

            ''Wörterbuchmeldung
            With stpWörterbuchLaden
                .Visibility = If(pbolShow, Visibility.Visible, Visibility.Collapsed)
                .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshWörterbuchLaden), Windows.Threading.DispatcherPriority.Background, Nothing)
            End With

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.ShowHideSpellCheckDictLoadHint()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the selected text block's RTF at the current selection in the main text. The current
    ''' text part is only checked for existence; the block is loaded through the control's own
    ''' Selection, which replaces any selected text.
    ''' </summary>
    Private Sub TextbausteinEinfügen()
        Try
            'Textbaustein in Text einfügen
            TXControlMain.Focus()

            If Not IsNothing(radcboTextbaustein.SelectedItem) Then
                Dim txtbst As Textbaustein = CType(radcboTextbaustein.SelectedItem, Textbaustein)
                Dim TextpartsItem As TXTextControl.IFormattedText = TXControlMain.TextParts.GetItem()
                If Not IsNothing(TextpartsItem) Then
                    TXControlMain.Selection.Load(txtbst.Text, TXTextControl.StringStreamType.RichTextFormat)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in MainWindow.TextbausteinEinfügen", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

#Region "BEFEHLE"

    ''' <summary>
    ''' The CanExecute handlers return early while the editor does not exist yet, during XAML
    ''' initialisation, and leave CanExecute at its default False. Setting Handled stops the query
    ''' from routing further.
    ''' </summary>
    Public Sub UndoCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Try
            If TXControlMain Is Nothing Then Exit Sub
            e.CanExecute = TXControlMain.CanUndo
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.UndoCommand_CanExecute()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub UndoCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Try
            TXControlMain.Undo()
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.UndoCommand_Executed()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub RedoCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Try
            If TXControlMain Is Nothing Then Exit Sub
            e.CanExecute = TXControlMain.CanRedo
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.RedoCommand_CanExecute()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub RedoCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Try
            TXControlMain.Redo()
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.RedoCommand_Executed()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Cut uses CanCopy, so Cut is enabled exactly when Copy is, that is, whenever there is a
    ''' selection to copy.
    ''' </summary>
    Public Sub CutCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Try
            If TXControlMain Is Nothing Then Exit Sub
            e.CanExecute = TXControlMain.CanCopy
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CutCommand_CanExecute()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub CutCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Try
            TXControlMain.Cut()
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CutCommand_Executed()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub CopyCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Try
            If TXControlMain Is Nothing Then Exit Sub
            e.CanExecute = TXControlMain.CanCopy
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CopyCommand_CanExecute()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub CopyCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Try
            TXControlMain.Copy()
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.CopyCommand_Executed()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub PasteCommand_CanExecute(sender As Object, e As CanExecuteRoutedEventArgs)
        Try
            If TXControlMain Is Nothing Then Exit Sub
            e.CanExecute = TXControlMain.CanPaste
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.PasteCommand_CanExecute()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub PasteCommand_Executed(sender As Object, e As ExecutedRoutedEventArgs)
        Try
            TXControlMain.Paste()
            e.Handled = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.PasteCommand_Executed()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

#Region "MENÜEREIGNISSE"

    ''' <summary>
    ''' Close raises Closing, where unsaved edits are offered for saving; cancelling that save can
    ''' keep the window open.
    ''' </summary>
    Private Sub Event_radmnuitmAbbrechen_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmAbbrechen.Click
        Me.Close()
    End Sub

    Private Sub Event_radmnuitmBeenden_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try

            Me.Close()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmBeenden_Click()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves three picture menus and the spell-check menu, telling them apart by
    ''' sender. The picture items first work out a start folder from the customer and project
    ''' settings. They then let the user pick a file, shrink it into a temporary JPEG, embed it at
    ''' the caret, and delete the temporary file. The original cursor is restored in Finally on
    ''' every path, including the early exits.
    ''' </summary>
    Private Sub Event_radmnuitmBildEinfügen_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmBildEinfügenDatenträger.Click, radmnuitmBildEinfügenKunde.Click, radmnuitmBildEinfügenProjekt.Click, radmnuitmRechtschreibprüfung.Click
        Dim objCursor As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.Wait
            Dim strStartPath As String = AppSettings.VelvelorPathServer

            Select Case True
                Case sender Is radmnuitmBildEinfügenDatenträger
                    strStartPath = AppSettings.VelvelorPathServer & "Bilder"

                Case sender Is radmnuitmBildEinfügenKunde
                    ' KundenArt "K" and "I" need a KundeNr to build the folder; "M" does not. Any
                    ' other value keeps VelvelorPathServer as the start folder.
                    Select Case AppSettings.KundenArt
                        Case "K"
                            ' In Visual Basic, comparing Nothing to String.Empty with = gives
                            ' True, so a missing KundeNr takes the hint branch instead of
                            ' throwing.
                            If IsNothing(AppSettings.KundeNr) Or AppSettings.KundeNr = String.Empty Then
                                MessageBox.Show("Dem Projekt wurde kein Kunde zugeordnet.", "Bilder einfügen", MessageBoxButton.OK, MessageBoxImage.Information)
                                Exit Sub
                            End If
                            strStartPath = AppSettings.DokuPath & "Kunden\" & AppSettings.KundeNr & "\Bilder"

                        Case "I"
                            If IsNothing(AppSettings.KundeNr) Or AppSettings.KundeNr = String.Empty Then
                                MessageBox.Show("Dem Projekt wurde kein Kunde zugeordnet.", "Bilder einfügen", MessageBoxButton.OK, MessageBoxImage.Information)
                                Exit Sub
                            End If
                            strStartPath = AppSettings.DokuPath & "Interessenten\" & AppSettings.KundeNr & "\Bilder"

                        Case "M"
                            strStartPath = AppSettings.DokuPath & "Manuell"
                    End Select

                Case sender Is radmnuitmBildEinfügenProjekt
                    Select Case AppSettings.KundenArt
                        Case "K"
                            ' The first letter of PrjRepNr picks project ("P") or repair ("R"),
                            ' and the rest names the folder. KundenArt "K", KundeNr "4711" and
                            ' PrjRepNr "P123" give DokuPath & "Kunden\4711\Projekt\123\Bilder". An
                            ' empty PrjRepNr makes Substring throw, which shows the error message
                            ' below.
                            If AppSettings.PrjRepNr.Substring(0, 1) = "P" Then
                                If IsNothing(AppSettings.KundeNr) Or AppSettings.KundeNr = String.Empty Then
                                    MessageBox.Show("Dem Projekt wurde kein Kunde zugeordnet.", "Bilder einfügen", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Exit Sub
                                End If
                                strStartPath = AppSettings.DokuPath & "Kunden\" & AppSettings.KundeNr & "\Projekt\" & AppSettings.PrjRepNr.Substring(1) & "\Bilder"

                            ElseIf AppSettings.PrjRepNr.Substring(0, 1) = "R" Then
                                If IsNothing(AppSettings.KundeNr) Or AppSettings.KundeNr = String.Empty Then
                                    MessageBox.Show("Dem Projekt wurde kein Kunde zugeordnet.", "Bilder einfügen", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Exit Sub
                                End If
                                strStartPath = AppSettings.DokuPath & "Kunden\" & AppSettings.KundeNr & "\Reparatur\" & AppSettings.PrjRepNr.Substring(1) & "\Bilder"
                            End If

                        Case "I"
                            If AppSettings.PrjRepNr.Substring(0, 1) = "P" Then
                                If IsNothing(AppSettings.KundeNr) Or AppSettings.KundeNr = String.Empty Then
                                    MessageBox.Show("Dem Projekt wurde kein Kunde zugeordnet.", "Bilder einfügen", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Exit Sub
                                End If
                                strStartPath = AppSettings.DokuPath & "Interessenten\" & AppSettings.KundeNr & "\Projekt\" & AppSettings.PrjRepNr.Substring(1) & "\Bilder"

                            ElseIf AppSettings.PrjRepNr.Substring(0, 1) = "R" Then
                                If IsNothing(AppSettings.KundeNr) Or AppSettings.KundeNr = String.Empty Then
                                    MessageBox.Show("Dem Projekt wurde kein Kunde zugeordnet.", "Bilder einfügen", MessageBoxButton.OK, MessageBoxImage.Information)
                                    Exit Sub
                                End If
                                strStartPath = AppSettings.DokuPath & "Interessenten\" & AppSettings.KundeNr & "\Reparatur\" & AppSettings.PrjRepNr.Substring(1) & "\Bilder"
                            End If

                        Case "M"
                            If AppSettings.PrjRepNr.Substring(0, 1) = "P" Then
                                strStartPath = AppSettings.DokuPath & "Manuell\" & "Projekt\" & AppSettings.PrjRepNr.Substring(1) & "\Bilder"

                            ElseIf AppSettings.PrjRepNr.Substring(0, 1) = "R" Then
                                strStartPath = AppSettings.DokuPath & "Manuell\Reparatur\" & AppSettings.PrjRepNr.Substring(1) & "\Bilder"
                            End If
                    End Select

                ' If the box is unchecked, checking it here raises its Checked handler, which
                ' loads the dictionary and turns checking on before the dialog opens. If it is
                ' already checked, or its state is Nothing, it stays as it is.
                Case sender Is radmnuitmRechtschreibprüfung
                    Dim bolRS As Boolean? = Not chkRechtschreibung.IsChecked
                    If bolRS.GetValueOrDefault Then chkRechtschreibung.IsChecked = True

                    TXControlMain.SpellCheckDialog()
                    ' The spell-check item leaves before the file dialog; Finally still restores
                    ' the cursor.
                    Exit Sub
            End Select

            Dim objOpenFileDlg As New Microsoft.Win32.OpenFileDialog
            With objOpenFileDlg
                ' A missing folder falls back one level up, and otherwise to C:\. For example, if
                ' ...\Projekt\123\Bilder is missing but ...\Projekt\123 exists, the dialog opens
                ' there.
                If Not IO.Directory.Exists(strStartPath) Then
                    Dim strPathParent As String = IO.Directory.GetParent(strStartPath).ToString
                    If Not IO.Directory.Exists(strPathParent) Then
                        strStartPath = "C:\"
                    Else
                        strStartPath = strPathParent
                    End If
                End If
                .InitialDirectory = strStartPath
            End With

            Dim bolRet As Boolean? = objOpenFileDlg.ShowDialog

            If bolRet.GetValueOrDefault Then
                'Verkleinerte Grafik in temp. Verzeichnis kopieren und einbinden
                Dim strPathTemp As String = Common.VB.Classes.PathHelper.GetTempPath()
                If Not IO.Directory.Exists(strPathTemp) Then IO.Directory.CreateDirectory(strPathTemp)
                ' A fixed temporary file name is reused for every insert. ResizeImage returns the
                ' path it actually wrote, and that path is both loaded and deleted below.
                Dim strFileNameTemp As String = strPathTemp & "\" & "WinRTF_SmallImg.jpg"

                'Verkleinere Bild
                strFileNameTemp = Common.VB.Classes.ImageHelper.ResizeImage(objOpenFileDlg.FileName, strFileNameTemp, 450, 450, System.Drawing.Imaging.ImageFormat.Jpeg)

                'Grafik einfügen
                Dim NewImage As New TXTextControl.Image(strFileNameTemp, 0)
                ' SaveAsData makes the document store the image data itself, so deleting the
                ' temporary file afterwards leaves the image in the text.
                NewImage.SaveMode = TXTextControl.ImageSaveMode.SaveAsData
                NewImage.Sizeable = True

                NewImage.Moveable = True
                ' Displayed at 50 percent of the shrunken image in each direction; the user can
                ' still resize and move it.
                NewImage.HorizontalScaling = 50
                NewImage.VerticalScaling = 50
                NewImage.ExportFilterIndex = 2
                ' The image is anchored at the start of the current selection.
                TXControlMain.Images.Add(NewImage, TXControlMain.Selection.Start)

                'Verkleinerte Grafikdatei wieder löschen
                IO.File.Delete(strFileNameTemp)

            End If

        Catch ex As Exception
            Dim mesg As String = "Fehler: " & ex.Message
            If Not IsNothing(ex.InnerException) Then mesg &= vbCrLf & ex.InnerException.Message
            mesg &= " in Modul:Main.Event_radmnuitmBildEinfügen_Click()"
            MessageBox.Show(mesg, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = objCursor
        End Try

    End Sub

    ''' <summary>
    ''' Opens a prompt for a default font name; the answer is handled in Event_OnClosedDefaultFont
    ''' once the prompt closes.
    ''' </summary>
    Private Sub Event_radmnuitmDefaultFont_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            Dim promptDlgParams As New DialogParameters With {
            .Content = "Schrifttyp:",
            .Header = "Standard-Schrifttyp...",
            .Closed = AddressOf Event_OnClosedDefaultFont,
            .CancelButtonContent = "Abbrechen",
            .OkButtonContent = "OK"
            }

            RadWindow.Prompt(promptDlgParams)

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in MainWindow.Event_radmnuitmDefaultFont_Click", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_OnClosedDefaultFont(sender As Object, e As WindowClosedEventArgs)
        Try
            ' Only OK stores the name, and it is not checked against the installed fonts. An empty
            ' answer is not Nothing, so it is stored as well; Nothing shows the hint instead.
            If e.DialogResult.GetValueOrDefault Then
                Dim strDefaultFont As String

                If Not IsNothing(e.PromptResult) Then
                    strDefaultFont = e.PromptResult
                    My.Settings.DefaultFontName = strDefaultFont
                Else
                    MessageBox.Show("Bitte geben Sie einen gültigen Schrifttyp ein.", "neues Dokument...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_OnClosedDefaultFont()", _
                             "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a database connection of the configured type for the version dialog and closes it
    ''' after the dialog returns. For JET, the connection string depends on a table name picked from
    ''' Quelle, and an unknown Quelle passes an empty name. With DatabaseTyp Undefined no connection
    ''' is created, so Open throws and the error message appears; GetCommandLineArgs normally ends
    ''' the program before that can happen.
    ''' </summary>
    Private Sub Event_radmnuitmInfo_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmInfo.Click
        Try
            'Verbindung zur Datenbank öffnen
            Dim objDBConnection As System.Data.Common.DbConnection = Nothing
            If AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.JET Then
                Dim strTableName As String = String.Empty
                Select Case AppSettings.Quelle
                    Case "PROJEKT", "PROJEKTNACHTRAG"
                        strTableName = "CDPROJEK"
                    Case "REPARATUR"
                        strTableName = "CDREPARA"
                    Case "BESTELLUNG"
                        strTableName = "CDBESTELL"
                End Select
                objDBConnection = New System.Data.OleDb.OleDbConnection(DataAccess.GetDatabaseConnectionString(strTableName))
            ElseIf AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL Then
                objDBConnection = New System.Data.SqlClient.SqlConnection(DataAccess.GetDatabaseConnectionString(String.Empty))
            End If

            objDBConnection.Open()

            Dim wndVersionInfo As New Common.VB.Dialogs.VersionInfo
            wndVersionInfo.Owner = Me
            wndVersionInfo.WindowStartupLocation = WindowStartupLocation.CenterScreen

            wndVersionInfo.DbConnection = objDBConnection
            wndVersionInfo.ShowDialog()

            objDBConnection.Close()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmInfo_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected text after confirmation, then reloads the list from DataSource. An
    ''' unsaved new text (IstNeu) is never sent to DataSource; the reload drops it from the list.
    ''' Pending edits are discarded by clearing the flag.
    ''' </summary>
    Private Sub Event_radmnuitmStammLöschen_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmStammLöschen.Click
        Try
            'Lösche Text
            Dim curText As RTFText = CType(radcboSuchbegriff.SelectedItem, RTFText)
            If IsNothing(curText) Then
                MessageBox.Show("Bitte wählen Sie einen Suchbegriff aus.", "Löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim strSuffix As String = ""
            ' The suffix says where the stored copy lives. A project text "Standard" asks
            ' "Standard aus Projekt löschen?", while a new unsaved text asks only "Standard
            ' löschen?".
            If Not curText.IstNeu Then strSuffix = If(curText.Projektspezifisch, " aus Projekt", " aus Stamm")
            If MessageBox.Show(curText.Suchbegriff & strSuffix & " löschen?", _
                               "Text löschen...", _
                               MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Me.Cursor = Cursors.Wait
                If Not curText.IstNeu Then DataSource.DeleteDataAnschreibenSchlusstext(curText)
                _DocumentChanged = False
                GetSuchbegriffe(AppSettings.StartTyp)
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmStammLöschen_Click()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub Event_radmnuitmStammNeu_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmStammNeu.Click
        Try
            Dim promptDlgParams As New DialogParameters With {
                .Owner = Me,
                .Content = "Suchbegriff:",
                .Header = "neues Textmodul...",
                .Closed = AddressOf Event_OnClosedNewSearchTerm,
                .CancelButtonContent = "Abbrechen",
                .OkButtonContent = "OK"
            }
            RadWindow.Prompt(promptDlgParams)

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmStammNeu_Click()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new text module from the prompt answer. "*" and "|" are removed before the empty
    ''' check: " *Neu| " becomes "Neu", while "**" becomes empty and is rejected. SetNewSuchbegriff
    ''' then creates and selects the text, and the whole text gets the default font.
    ''' </summary>
    Private Sub Event_OnClosedNewSearchTerm(sender As Object, e As WindowClosedEventArgs)
        Try
            If e.DialogResult.GetValueOrDefault Then
                'Suchbegriff auswerten und neuen Datensatz anlegen
                Dim Suchbegriff As String = If(IsNothing(e.PromptResult), "", e.PromptResult)
                Suchbegriff = Suchbegriff.Replace("*", "").Replace("|", "").Trim
                If String.IsNullOrEmpty(Suchbegriff) Then
                    MessageBox.Show("Bitte geben Sie einen gültigen Suchbegriff ein.", "neues Textmodul...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

                SetNewSuchbegriff(Suchbegriff)

                'Alle Textteile selektieren und Standard-Schrifttyp zuweisen 
                TXControlMain.SelectAll()
                ' SelectAll comes first, so the font applies to the whole newly loaded starting
                ' text rather than to the caret position only.
                If Not IsNothing(My.Settings.DefaultFontName) Then TXControlMain.Selection.FontName = My.Settings.DefaultFontName

            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_OnClosedNewSearchTerm()", _
                             "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Always saves the selected text into master data, even when a project is active, then reloads
    ''' the list and reselects the master copy. With no selection, SaveRTFText shows a hint and the
    ''' handler leaves; Finally still clears the wait cursor.
    ''' </summary>
    Private Sub Event_radmnuitmStammSpeichern_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmStammSpeichern.Click
        Me.Cursor = Cursors.Wait
        Try
            ' Im Stamm speichern
            Dim curText As RTFText = CType(radcboSuchbegriff.SelectedItem, RTFText)

            If Not SaveRTFText(curText, False) Then Exit Sub
            _DocumentChanged = False
            GetSuchbegriffe(AppSettings.StartTyp)

            Dim NewRTFText = TryCast(radcboSuchbegriff.ItemsSource, List(Of RTFText))
            ' The reload replaces the list, so the saved text is looked up again by search term,
            ' compared with case sensitivity, among texts that are not project-specific.
            Dim selItem = NewRTFText.FirstOrDefault(Function(t) String.Equals(t.Suchbegriff, curText.Suchbegriff) And Not t.Projektspezifisch)
            radcboSuchbegriff.SelectedItem = selItem

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmSpeichern_Click()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub Event_radmnuitmTabelleNeu_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmTabelleNeu.Click
        Try
            Dim objwndInsertTable As New InsertTable
            objwndInsertTable.ShowDialog()
            ' Only a True dialog result adds a table; the row and column values are converted with
            ' CInt before they reach the editor.
            If objwndInsertTable.DialogResult.GetValueOrDefault Then
                TXControlMain.Tables.Add(CInt(objwndInsertTable.radnumZeilen.Value.Value), _
                                    CInt(objwndInsertTable.radnumSpalten.Value.Value))
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmTabelleNeu_Click()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radmnuitmÜbernehmen_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmÜbernehmen.Click
        Me.Cursor = Cursors.Wait
        Try
            ' Saves into the project when PrjRepNr is set and into master data otherwise, then
            ' closes. Clearing the flag before Close keeps Closing from asking again; a failed
            ' save leaves the window open.
            Dim bolProject As Boolean = Not String.IsNullOrEmpty(AppSettings.PrjRepNr)
            Dim curText As RTFText = CType(radcboSuchbegriff.SelectedItem, RTFText)
            If Not SaveRTFText(curText, bolProject) Then Exit Sub
            _DocumentChanged = False
            Me.Close()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmSpeichern_Click()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

#End Region

#Region "STEUEKLEMENTE"
    ''' <summary>
    ''' rechtschreibprüfung durchführen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Event_chkRechtschreibung_Checked(sender As Object, e As RoutedEventArgs) Handles chkRechtschreibung.Checked, chkRechtschreibung.Unchecked
        ' Checking or unchecking the box loads the dictionary on first use, turns spell checking
        ' on or off, and stores the choice as "True" or "False" in the user settings.
        ' ContentRendered parses that string back. The previous cursor is restored rather than
        ' cleared.
        Dim objCursor As Cursor = Me.Cursor
        Try
            Me.Cursor = Cursors.Wait
            'Lade aktuelles Wörterbuch
            If String.IsNullOrEmpty(TXControlMain.SpellChecker) Then
                LoadSpellCheckerDictionary()
            End If

            ' Nullable.Equals treats an indeterminate checkbox (Nothing) as unchecked.
            TXControlMain.IsSpellCheckingEnabled = Nullable.Equals(CType(sender, CheckBox).IsChecked, True)
            'Benutzereinstellung speichern
            My.Settings.Rechtschreibprüfung = TXControlMain.IsSpellCheckingEnabled.ToString
            My.Settings.Save()
        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_chkRechtschreibung_Checked()", _
                             "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = objCursor

        End Try
    End Sub


    ''' <summary>
    ''' Switches between letter, closing text and cover letter. With unsaved edits, the user is
    ''' asked first, and only Error stops the switch. Without edits and with a project active, the
    ''' selected text is saved into the project without asking. The editor is then emptied and
    ''' StartTyp set from the sender, using the SUB variants for category SUBUNTERNEHMER. Finally
    ''' the list is reloaded, and the first project-specific text (or nothing) is selected.
    ''' </summary>
    Private Sub Event_hypWechsel_Click(sender As Object, e As RoutedEventArgs) Handles hypWechselAnschreiben.Click, hypWechselSchlußtext.Click, hypWechselArchitektenAnschreiben.Click
        Try
            Dim curText As RTFText = CType(radcboSuchbegriff.SelectedItem, RTFText)

            'Prüfen ob aktueller Text geändert und gespeichert werden muss
            Dim bolProject As Boolean = Not String.IsNullOrEmpty(AppSettings.PrjRepNr) ' else Stamm
            If _DocumentChanged Then
                If DocumentChanged(curText) = EnumDocumentChanged.Error Then Exit Sub
            Else
                If Not IsNothing(curText) And bolProject Then
                    If Not SaveRTFText(curText, bolProject) Then Exit Sub
                End If
            End If

            AppSettings.DefaultText = Nothing
            TXControlMain.Text = String.Empty
            ' Reset after the editor is emptied, so the empty editor does not count as an edit.
            _DocumentChanged = False

            '1. Start des Dokuments definieren
            Select Case True
                Case sender Is hypWechselAnschreiben
                    AppSettings.StartTyp = If(AppSettings.Kategorie = "SUBUNTERNEHMER", "ANSCHREIBENSUB", "ANSCHREIBEN")
                Case sender Is hypWechselSchlußtext
                    AppSettings.StartTyp = If(AppSettings.Kategorie = "SUBUNTERNEHMER", "SCHLUSSTEXTSUB", "SCHLUSSTEXT")
                Case sender Is hypWechselArchitektenAnschreiben
                    AppSettings.StartTyp = "DECKBLATT"
            End Select

            'Lade Suchbegriffe
            GetSuchbegriffe(AppSettings.StartTyp)

            'Den zu ladenden Suchbegriff festlegen
            Dim Suchtext = TryCast(radcboSuchbegriff.ItemsSource, List(Of RTFText))
            Dim Item As RTFText = Nothing
            If Not IsNothing(Suchtext) Then
                Item = Suchtext.Find(Function(t) t.Projektspezifisch = True)
            End If
            radcboSuchbegriff.SelectedItem = Item

            SetTitel(AppSettings.StartTyp)

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_hypWechsel_Click()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Asks about unsaved edits before the window closes. Saved and Canceled let the close go
    ''' ahead, while Error cancels it so the user keeps the text. An exception shows a message and
    ''' the close continues.
    ''' </summary>
    Private Sub Event_Main_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            'Prüfen ob aktueller Text geändert und gespeichert werden muss
            If _DocumentChanged Then
                Dim curText As RTFText = CType(radcboSuchbegriff.SelectedItem, RTFText)
                ' Any result other than Error leaves the handler here with e.Cancel untouched.
                If Not DocumentChanged(curText) = EnumDocumentChanged.Error Then Exit Sub
                e.Cancel = True
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.ResizeScreen()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' ContentRendered fires once, after the first render, so sizing and restoring the spell-check
    ''' setting happen a single time. A stored value that is not "True" or "False" leaves spell
    ''' checking off. Setting True raises the Checked handler, which loads the dictionary.
    ''' </summary>
    Private Sub Event_Main_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            'Nur einmal beim Anzeigen des Formulars aufrufen
            'Auflösung bestimmen, setzen der Größe des Formulars und zentrieren
            ResizeScreen()

            'Rechtschreibprüfung initialisieren
            Dim myvar As Boolean
            If Boolean.TryParse(My.Settings.Rechtschreibprüfung, myvar) Then
                chkRechtschreibung.IsChecked = myvar
            Else
                chkRechtschreibung.IsChecked = False
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_Main_ContentRendered()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Startup order: the path and ini file are checked first, then start parameters fill
    ''' AppSettings, and only then does InitControls build the window from them. GetCommandLineArgs
    ''' ends the program itself if a parameter check fails.
    ''' </summary>
    Private Sub Event_Main_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' The path and calsavex.ini are checked before the start parameters are read. Either
            ' failure closes the window.
            If String.IsNullOrEmpty(AppSettings.VelvelorPathServer) Then
                MessageBox.Show("Fehlender Eintrag [VelveLor] in der Registry (Software\Codex\Pfade).", "WinArchiv - Lese Velvelor-Pfad aus Registry...", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.Close()
                Exit Sub
            End If

            ' The file name is appended directly, so VelvelorPathServer is expected to end with a
            ' path separator, as the "Bilder" folder in the picture handler also assumes.
            If Not IO.File.Exists(AppSettings.VelvelorPathServer & "calsavex.ini") Then
                MessageBox.Show("calsavex.ini nicht gefunden" & vbCrLf & "Dateipfad: " & AppSettings.VelvelorPathServer & "calsavex.ini", "WinArchiv - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Me.Close()
                Exit Sub
            End If

            'Einstellungen festlegen
            GetCommandLineArgs()

            'Formular initialisieren
            InitControls()

            'EventHandler zuweisen
            Call AddEventHandler()

            ' Focus goes to the editor last, after InitControls may already have loaded a text.
            TXControlMain.Focus()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_Main_Loaded()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Inserts the field when the dropdown closes, then clears the selection, so the same field can
    ''' be chosen again and a dropdown closed without a choice inserts nothing.
    ''' </summary>
    Private Sub Event_radcboDatenfeld_DropDownClosed(sender As Object, e As EventArgs) Handles radcboDatenfeld.DropDownClosed
        Try
            If Not IsNothing(radcboDatenfeld.SelectedItem) Then
                DatenfeldEinfügen()
                radcboDatenfeld.SelectedItem = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in MainWindow.Event_radcboDatenfeld_DropDownClosed", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Choosing a font only offers to make it the default for new texts; it does not change the
    ''' font of the text in the editor. Declining puts the stored default back into the box. Closing
    ''' with no selection makes ToString throw, and the error message is shown.
    ''' </summary>
    Private Sub Event_radcboFonts_DropDownClosed(sender As Object, e As EventArgs) Handles radcboFonts.DropDownClosed
        Dim strFontNewDefault As String
        Try
            strFontNewDefault = radcboFonts.SelectedItem.ToString
            If MessageBox.Show("Schriftart: " & strFontNewDefault & " zukünftig als Standardschriftart für neue Texte verwenden?", _
                              "Info Schrifttyp...", _
                               MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                My.Settings.DefaultFontName = strFontNewDefault
            Else
                'Standard-Schrifttyp wieder in Combobox auswählen
                For Each objFont As Object In radcboFonts.Items
                    If objFont.ToString = My.Settings.DefaultFontName Then
                        radcboFonts.SelectedItem = objFont
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radcboFonts_DropDownClosed()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The chosen item's Tag is converted to an Integer and set as LineSpacing in the editor's
    ''' input format.
    ''' </summary>
    Private Sub Event_radcboLineSpacing_DropDownClosed(sender As Object, e As EventArgs) Handles radcboLineSpacing.DropDownClosed
        Try
            If Not IsNothing(radcboLineSpacing.SelectedItem) Then
                Dim intSpacing As Integer = CInt(CType(radcboLineSpacing.SelectedItem, RadComboBoxItem).Tag)
                If Not IsNothing(TXControlMain) Then TXControlMain.InputFormat.LineSpacing = intSpacing
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Main.Event_radcboLineSpacing_DropDownClosed", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the text chosen in the search-term box, offering first to save edits to the text being
    ''' left. The static flag blocks re-entry, because this handler sets SelectedItem itself and may
    ''' reload the list, and both raise this event again. Those nested calls return at once. The
    ''' flag is cleared after the Try, which also runs after an error or Exit Try.
    ''' </summary>
    Private Sub Event_radcboSuchbegriff_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboSuchbegriff.SelectionChanged
        Static bolNewItemAdded As Boolean = False

        'Lade RTF-Text, der über die cboSuchbegriff selektiert wurde.
        'Nach Aufruf die Focusanweisung für das Dokument definieren.
        If bolNewItemAdded Then Exit Sub

        Try
            bolNewItemAdded = True

            ' Prüfe auf geänderten Text Speichern
            Dim remText As RTFText = Nothing
            ' RemovedItems holds the text that was shown until now, which is the one the pending
            ' edits belong to.
            If _DocumentChanged Then
                If e.RemovedItems.Count > 0 Then
                    remText = CType(e.RemovedItems(0), RTFText)
                    ' Offers to save the text being left before the list is reloaded. When the
                    ' save fails, the previous text stays selected; otherwise the new selection
                    ' goes ahead.
                    If DocumentChanged(remText) = EnumDocumentChanged.Error Then
                        radcboSuchbegriff.SelectedItem = remText
                        Exit Try
                    End If
                    ' The list is reloaded after saving, so it reflects what was just stored.
                    GetSuchbegriffe(AppSettings.StartTyp)

                End If
            End If

            ' Optional auswählen des neu hinzu gefügten Textes
            Dim curText As RTFText = Nothing
            ' The added item is looked up again by search term and project flag, because the
            ' reload above may have replaced the list objects. An unsaved new text is missing from
            ' a reloaded list and is added back. For example, creating a text while the previous
            ' one has edits saves the previous one, reloads, and then re-adds and selects the new
            ' text.
            If e.AddedItems.Count > 0 Then
                Dim selAddedItem As RTFText = CType(e.AddedItems(0), RTFText)
                ' The cast from ItemsSource relies on late binding, so any list other than List(Of
                ' RTFText) throws here and shows the error message.
                Dim cboItemSource As List(Of RTFText) = radcboSuchbegriff.ItemsSource
                curText = cboItemSource.FirstOrDefault(Function(t) String.Equals(t.Suchbegriff, selAddedItem.Suchbegriff) And t.Projektspezifisch = selAddedItem.Projektspezifisch)
                ' Neuen Text auswählen, wenn Prjunabhängig hinzugefügt
                If IsNothing(curText) And selAddedItem.IstNeu Then
                    curText = selAddedItem
                    cboItemSource.Add(curText)
                End If
            End If

            ' Runs while the flag is set, so this assignment raises no nested load. If nothing was
            ' added, curText is Nothing, and LoadRTFText hides the editor and shows the hint.
            radcboSuchbegriff.SelectedItem = curText

            LoadRTFText(curText)

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radcboSuchbegriff_SelectionChanged()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        bolNewItemAdded = False
    End Sub

    Private Sub Event_radcboTextbaustein_DropDownClosed(sender As Object, e As EventArgs) Handles radcboTextbaustein.DropDownClosed
        Try
            If Not IsNothing(radcboTextbaustein.SelectedItem) Then
                TextbausteinEinfügen()
                radcboTextbaustein.SelectedItem = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in MainWindow.Event_radcboTextbaustein_DropDownClosed", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both color pickers: the sender decides whether the chosen color goes to the text
    ''' color or the background color of the selection, after conversion to the editor's color type.
    ''' </summary>
    Private Sub Event_radcpiFarbeSchrift_SelectedColorChanged(sender As Object, e As EventArgs)
        Try
            Select Case True
                Case sender Is radcpiFarbeSchrift
                    TXControlMain.Selection.ForeColor = ColorUtils.FromWindowsMediaColor(radcpiFarbeSchrift.SelectedColor)
                Case sender Is radcpiFarbeHintergrund
                    TXControlMain.Selection.TextBackColor = ColorUtils.FromWindowsMediaColor(radcpiFarbeHintergrund.SelectedColor)
            End Select

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_radcpiFarbe_SelectedColorChanged()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Every change re-queries the command states, so Undo and Redo are enabled correctly, and
    ''' marks the text as edited.
    ''' </summary>
    Private Sub Event_TXControlMain_Changed(sender As Object, e As EventArgs) Handles TXControlMain.Changed
        Try
            CommandManager.InvalidateRequerySuggested()
            _DocumentChanged = True

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_TXControlMain_Changed()", _
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Cut and Copy depend on the selection, so their states are refreshed when the editor gains
    ''' focus.
    ''' </summary>
    Private Sub Event_TXControlMain_GotFocus(sender As Object, e As RoutedEventArgs) Handles TXControlMain.GotFocus
        CommandManager.InvalidateRequerySuggested()
    End Sub


    ''' <summary>
    ''' Moving the caret can change the selection, so the command states are re-queried here as
    ''' well.
    ''' </summary>
    Private Sub Event_TXControlMain_InputPositionChanged(sender As Object, e As EventArgs) Handles TXControlMain.InputPositionChanged
        CommandManager.InvalidateRequerySuggested()
    End Sub


    ''' <summary>
    ''' Selecting all and focusing lets typing replace the whole search term at once.
    ''' </summary>
    Private Sub Event_txtSuchbegriff_Loaded(sender As Object, e As Windows.RoutedEventArgs)
        Try
            CType(sender, TextBox).SelectAll()
            CType(sender, TextBox).Focus()

        Catch ex As Exception
            MessageBox.Show("Fehler: " & ex.Message & " in Modul:Main.Event_txtSuchbegriff_Loaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Result of DocumentChanged; callers test only for Error.
    ''' </summary>
    Private Enum EnumDocumentChanged
        Saved = 0
        Canceled = 1
        [Error] = -1
    End Enum
#End Region

End Class
