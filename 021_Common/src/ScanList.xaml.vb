' A dialog that turns a buffer of pipe-separated scanner tokens into a grid of device rows and, on
' confirmation, books the valid rows as check-outs or check-ins. When the content is first
' rendered, ReadScanBuffer parses ScanDeviceBuffer, pairs each device scan with the project and
' staff numbers scanned around it, expands collective-slip scans into their devices, and fills the
' project and employee picker columns. CheckScans then decides for each row whether it goes in or
' out, and marks defective, locked or duplicate devices invalid. Deleting a row re-runs
' CheckScans. The OK handler groups check-outs by employee into slips, can print them, writes both
' kinds of booking through ProjektData, refreshes the main window's device grid and clears its
' scan buffer before closing.
Imports Telerik
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports DataObjects
Imports Classes
Imports ScannerInterface

Public Class ScanList
    ''' <summary>
    ''' ReadScanBuffer classifies tokens by testing these prefixes with StartsWith. The A and E
    ''' values are not token prefixes: they are the codes CheckScans writes into ScanData.Aktion and
    ''' the OK handler filters on.
    ''' </summary>
    Private ScanTyp_Gerät As String = "G"
    Private ScanTyp_Projekt As String = "P"
    Private ScanTyp_Reparatur As String = "R"
    Private ScanTyp_Auslagern As String = "A"
    Private ScanTyp_Einlagern As String = "E"
    ''' <summary>
    ''' A token starting with S is a whole slip ID, matched against the Auftrag value of bookings;
    ''' the slip IDs built in the OK handler also start with S.
    ''' </summary>
    Private ScanTyp_SammelEinlagern As String = "S"
    Private ScanTyp_Mitarbeiter As String = String.Empty


    ''' <summary>
    ''' Pack URIs of the icons CheckScans puts into ScanData.Warning: OK for every row at the start
    ''' of a check, warning once a row is invalidated.
    ''' </summary>
    Private BildPfadWarning As String = "/Geräteverwaltung;component/Images/warning_32.png"
    Private BildPfadOK As String = "/Geräteverwaltung;component/Images/ok_32.png"
    ''' <summary>
    ''' Must hold the scanner text before ContentRendered fires, because ReadScanBuffer splits it
    ''' then; a Nothing value makes Split throw, and the error is reported.
    ''' </summary>
    Private _ScanDeviceBuffer As String
    ''' <summary>
    ''' Holds the last project or repair token seen while parsing, prefix included (e.g. 'P4711');
    ''' device tokens parsed afterwards copy it into PrjNrFromScanBuffer.
    ''' </summary>
    Private _PrjNrScanList As String

    Public Property ScanDeviceBuffer() As String
        Get
            Return Me._ScanDeviceBuffer
        End Get
        Set(ByVal value As String)
            Me._ScanDeviceBuffer = value
        End Set
    End Property
    Public Property PrjNrScanList() As String
        Get
            Return Me._PrjNrScanList
        End Get
        Set(ByVal value As String)
            Me._PrjNrScanList = value
        End Set
    End Property

    ''' <summary>
    ''' Serves both dialog buttons by name: OK books check-outs, grouped into slips per employee,
    ''' and then check-ins; the other button closes directly.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Computed once per click, so all slips from one confirmation share this timestamp and
        ' differ only by the two-digit counter appended below.
        Dim EntnahmeScheinBaseText As String = "S" & Date.Now.ToString("yyMMddHHmmss")
        Try

            ' Any button other than radbtnOK skips all booking and only closes the window.
            If CType(sender, RadButton).Name = "radbtnOK" Then

                ' ************ AUSLAGERN -> GeräteVerwalung CHeckOut  ***********
                '==================================================================
                Dim AuslagernList As List(Of ScanData) = CType(Me.radgrdScanList.ItemsSource, List(Of ScanData)).FindAll(Function(fc As ScanData) fc.Aktion = ScanTyp_Auslagern _
                                                                                                   And fc.IsValid = True)
                ' Only rows that CheckScans left valid with action A are booked. Invalid rows, and
                ' rows whose device was not found (empty Aktion), are ignored here.
                If AuslagernList.Count > 0 Then

                    ' One valid check-out row without an employee name aborts the whole
                    ' confirmation, check-ins included, and leaves the window open so the user can
                    ' fix the row.
                    If AuslagernList.FindAll(Function(fc As ScanData) fc.MitarbeiterName = String.Empty).Count > 0 Then
                        MessageBox.Show("Bitte ordnen Sie allen Geräten Mitarbeiter zu." & vbNewLine & _
                                        "Klicken Sie hierzu auf die Spalte [Mitarbeiter-Auswahl] und wählen Sie den entprechenden Mitarbeiter aus.", "unvollständige Eingabe...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        Return
                    End If

                    ' Sorting by name puts each employee's rows next to each other, which the
                    ' slip-numbering loop below relies on.
                    AuslagernList.Sort(Function(p1, p2) p1.MitarbeiterName.CompareTo(p2.MitarbeiterName))

                    Dim EntnahmeNummer As Integer = 0
                    Dim MitarbeiterName As String = String.Empty
                    Dim EntnahmeScheinID As String = String.Empty
                    Dim Projekte As List(Of Projekt) = CType(Me.radgrdcolProjekt.ItemsSource, List(Of Projekt))
                    For Each ScanData In AuslagernList
                        ' A new slip starts whenever the name changes: names A, A, B give numbers
                        ' 1, 1, 2 and IDs ending '01', '01', '02'. Beyond 99 employees the suffix
                        ' grows to three digits.
                        If MitarbeiterName <> ScanData.MitarbeiterName Then
                            MitarbeiterName = ScanData.MitarbeiterName
                            EntnahmeNummer += 1
                            EntnahmeScheinID = EntnahmeScheinBaseText & EntnahmeNummer.ToString("00")
                        End If

                        ScanData.EntnahmeNr = EntnahmeNummer
                        ScanData.EntnahmeScheinID = EntnahmeScheinID

                        ScanData.Datum = Date.Today
                        ' ListIndexProjekt is a position in the project column's list, where
                        ' position 0 is the placeholder row, so 0 means no project.
                        If ScanData.ListIndexProjekt = 0 Then
                            ScanData.Projekt = String.Empty
                        Else
                            ScanData.Projekt = Projekte(ScanData.ListIndexProjekt).PrjNr
                        End If
                    Next
                    ' The singular wording is chosen when there is exactly one check-out row, not
                    ' when there is exactly one slip.
                    If MessageBox.Show("Wollen Sie " & IIf(AuslagernList.Count = 1, "einen Entnahmeschein drucken?", "Entnahmescheine drucken?").ToString, _
                                       "Ausgabe mit Entnahmeschein...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        Reporting.PrintEntnahmescheinPro(AuslagernList, Date.Now.ToString("dd.MM.yyyy") & " (" & DateTime.Now.ToString("HH:mm") & ")")
                    End If

                    ' Rows whose device number matches no device are left out of the booking,
                    ' although they were numbered and may have been printed.
                    Dim GeräteVerwaltungNewAusgabe As New List(Of GeräteVerwaltung)
                    For Each fc In AuslagernList

                        Dim GerätNummer As Integer = fc.GeräteNummer
                        Dim Gerät As Gerät = ProjektData.Geräte.Find(Function(fc1 As Gerät) fc1.Nummer = GerätNummer)

                        If Not IsNothing(Gerät) Then
                            With GeräteVerwaltungNewAusgabe
                                ' The slip ID goes into Auftrag, so scanning that ID later as an S
                                ' token brings back every device of the slip for a collective
                                ' check-in. The employee number is stored in Nummer.
                                .Add(New GeräteVerwaltung With {.CheckOut = Date.Today, .FM_Index = Gerät.FM_Index, .GUID = Guid.NewGuid.ToString _
                                             , .Nummer = fc.MitarbeiterNummer, .PrjNr = fc.Projekt, .Reparatur = False _
                                             , .Auftrag = fc.EntnahmeScheinID, .Notizen = fc.Notizen})
                            End With
                        End If

                    Next

                    If GeräteVerwaltungNewAusgabe.Count > 0 Then
                        '========================
                        ' Record GeräteVerwaltung
                        '------------------------
                        ' >>>>>>>>>>CALL<<<<<<<<<<
                        '------------------------
                        ProjektData.SetDataGeräteVerwaltungOut(GeräteVerwaltungNewAusgabe)
                        ' The cached device list is cleared before the main grid is bound to
                        ' ProjektData.Geräte again, so the grid gets whatever that property yields
                        ' after the booking.
                        ProjektData.Geräte = Nothing
                        CType(My.Application.MainWindow, Main).radgrdGeräte.ItemsSource = ProjektData.Geräte
                    End If

                End If

                ' ************ EINLAGERN -> GeräteVerwalung CHeckIn  ***********
                '==================================================================
                Dim EinlagernList As List(Of ScanData) = CType(Me.radgrdScanList.ItemsSource, List(Of ScanData)).FindAll(Function(fc As ScanData) fc.Aktion = ScanTyp_Einlagern _
                                                                                                   And fc.IsValid = True)
                If EinlagernList.Count > 0 Then

                    ' These are parallel lists: entry i of NotizenList belongs to entry i of
                    ' FM_IndexList. Both are appended together, and missing notes become empty
                    ' strings so the counts stay equal.
                    Dim FM_IndexList As New List(Of Integer)
                    Dim NotizenList As New List(Of String)
                    For Each fc In EinlagernList
                        Dim Gerät As Gerät = ProjektData.Geräte.Find(Function(fc1 As Gerät) fc1.Nummer = fc.GeräteNummer)
                        If Not IsNothing(Gerät) Then
                            FM_IndexList.Add(Gerät.FM_Index)
                            If IsNothing(fc.Notizen) Then
                                NotizenList.Add(String.Empty)
                            Else
                                NotizenList.Add(fc.Notizen)
                            End If
                        End If
                    Next
                    If FM_IndexList.Count > 0 Then
                        '========================
                        ' Setze Gerät.IsAusgeliehen = True
                        ' Record GeräteVerwaltung
                        '------------------------
                        ' >>>>>>>>>>CALL<<<<<<<<<<
                        '------------------------
                        ProjektData.SetDataGeräteVerwaltungIn(FM_IndexList, NotizenList)
                        ProjektData.Geräte = Nothing
                        CType(My.Application.MainWindow, Main).radgrdGeräte.ItemsSource = ProjektData.Geräte
                    End If

                End If

                ProjektData.GeräteVerwaltung = ProjektData.GetDataGeräteVerwaltung ' Kann entfallen, nach dem der aktuelle Satz separat auf Checkin oder Out gesetzt wird
                ' Runs after both kinds of booking, even when neither list had any rows.
                ProjektData.SetStatusGerätCheckInOut(0, True)
                CType(My.Application.MainWindow, Main).radgrdGeräte.Rebind()
                ' Clearing the main window's buffer and event text keeps the same scans from being
                ' offered again.
                CType(My.Application.MainWindow, Main).ScansDeviceBuffer = String.Empty
                CType(My.Application.MainWindow, Main).txtScanEvents.Text = String.Empty
            End If

            ' Close sits inside the Try, so an exception during booking shows the error and keeps
            ' the window open.
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the row whose GUID matches, then rebinds and re-runs CheckScans so that duplicate
    ''' flags on the remaining copies are recomputed. An unknown GUID removes nothing.
    ''' </summary>
    Private Sub ScanDelete(pstrGUID As String)
        Try
            Dim fc As ScanData = CType(Me.radgrdScanList.ItemsSource, List(Of ScanData)).Find(Function(fc1 As ScanData) fc1.GUID = pstrGUID)
            CType(Me.radgrdScanList.ItemsSource, List(Of ScanData)).Remove(fc)
            Me.radgrdScanList.Rebind()
            Me.CheckScans()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    Private Sub Event_ScanList_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
    End Sub

    ''' <summary>
    ''' ReadScanBuffer must run first, because CheckScans reads the item sources that it sets.
    ''' </summary>
    Private Sub Event_ScanList_ContentRendered(sender As System.Object, e As System.EventArgs) Handles Me.ContentRendered
        Try
            Me.ReadScanBuffer()
            Me.CheckScans()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub ReadScanBuffer()
        Try
            ' ************
            'Convert ProjektData.Projekte to WPF data.ProjektListData
            Me.PrjNrScanList = Nothing
            Dim ProjektListData As New List(Of Projekt)
            ProjektListData.AddRange(ProjektData.Projekte)
            ' Projects are sorted by number and the placeholder is put at position 0. Index is
            ' then renumbered so that every item's Index equals its position, which is the value
            ' ListIndexProjekt stores.
            ProjektListData.Sort(Function(p1, p2) p1.PrjNr.CompareTo(p2.PrjNr))
            ProjektListData.Insert(0, New Projekt With {.Index = 0, .Display = "Projekt auswählen (optional)" & vbNewLine & "Tippen Sie die Projekt-Nr. ein", _
                                                        .ListIndexProjekt = -1, .PrjNr = String.Empty, .Reparatur = False, .Suchbegriff = String.Empty})
            Dim Index As Integer = 0
            For Each row In ProjektListData
                row.Index = Index
                Index += 1
            Next
            ' Set before parsing because the enrichment loop below looks projects up through this
            ' column's source.
            Me.radgrdcolProjekt.ItemsSource = ProjektListData
            Dim ScanData() As String = Me.ScanDeviceBuffer.Split("|"c)
            Dim ScanList As New List(Of ScanData)
            Dim MitarbeiterNummerSingle As String = String.Empty

            ' Tokens are handled in scan order, and the first matching prefix wins: G, then S,
            ' then P or R, and anything else as a staff number.
            For Each fcScanData In ScanData
                If fcScanData.Trim <> String.Empty Then

                    Select Case True
                        Case fcScanData.StartsWith(ScanTyp_Gerät)
                            ' 'G123' yields device 123; a bare 'G' or a non-numeric rest is
                            ' dropped.
                            If fcScanData.Length > 1 Then
                                Dim intVal As Integer
                                If Integer.TryParse(fcScanData.Substring(1), intVal) Then
                                    Dim PrjNumberFromScanBuffer As String = String.Empty
                                    ' The device takes the project token scanned most recently
                                    ' before it, so a project must be scanned ahead of its
                                    ' devices. PrjNrScanList was reset to Nothing above, and in VB
                                    ' Nothing = String.Empty is True, so no project token means no
                                    ' project.
                                    If Not PrjNrScanList = String.Empty Then
                                        PrjNumberFromScanBuffer = PrjNrScanList
                                    End If
                                    ScanList.Add(New ScanData With {.GeräteNummer = intVal _
                                                                    , .PrjNrFromScanBuffer = PrjNumberFromScanBuffer _
                                                                    , .MitarbeiterNummer = String.Empty _
                                                                    , .MitarbeiterName = String.Empty _
                                                                    , .Info = String.Empty _
                                                                    , .ScanTypSingle = fcScanData _
                                                                    , .Aktion = String.Empty _
                                                                    , .AktionFullText = String.Empty})
                                    ' A staff number that no waiting device took is applied here
                                    ' to every following device until the next staff number
                                    ' arrives, e.g. '100|G1|G2' gives both devices 100.
                                    If MitarbeiterNummerSingle <> String.Empty Then ' ermittelt in vorhergehender Schleife
                                        ScanList(ScanList.Count - 1).MitarbeiterNummer = MitarbeiterNummerSingle
                                    End If
                                End If
                            End If
                        Case fcScanData.StartsWith(ScanTyp_SammelEinlagern)
                            ' The whole token is compared with Auftrag, so an S token finds every
                            ' booking written under that slip ID. Each booking is mapped to its
                            ' device by FM_Index and keeps the booked employee number.
                            Dim GeräteVerwaltungSammelEinlagern As List(Of GeräteVerwaltung) = ProjektData.GeräteVerwaltung.FindAll(Function(fc As GeräteVerwaltung) fc.Auftrag = fcScanData)
                            If GeräteVerwaltungSammelEinlagern.Count > 0 Then
                                For Each fcGeräteVerwaltung In GeräteVerwaltungSammelEinlagern
                                    Dim GerätEinlagern As Gerät = ProjektData.Geräte.Find(Function(fc As Gerät) fc.FM_Index = fcGeräteVerwaltung.FM_Index)
                                    If Not IsNothing(GerätEinlagern) Then
                                        Dim ProjektIndex As Integer = -1
                                        Dim Projekt As String = String.Empty
                                        ' These rows start with no project and index -1; the
                                        ' enrichment loop below may fill both in from the device's
                                        ' current project.
                                        ScanList.Add(New ScanData With {.GeräteNummer = GerätEinlagern.Nummer _
                                                                        , .MitarbeiterNummer = fcGeräteVerwaltung.Nummer _
                                                                        , .Info = String.Empty _
                                                                        , .ScanTypSingle = fcScanData _
                                                                        , .Aktion = String.Empty _
                                                                        , .AktionFullText = String.Empty _
                                                                        , .Projekt = Projekt _
                                                                        , .ListIndexProjekt = ProjektIndex})
                                    End If
                                Next

                            End If
                        Case fcScanData.StartsWith(ScanTyp_Projekt) OrElse fcScanData.StartsWith(ScanTyp_Reparatur)
                            If fcScanData.Length > 1 Then
                                ' The full token, prefix included, is kept, and repair tokens are
                                ' treated exactly like project tokens here.
                                Me.PrjNrScanList = fcScanData
                            End If

                        Case Else
                            ' ****************
                            ' Es muss die Mitarbeiternummer sein
                            Dim Mitarbeiternummer As Integer = 0
                            ' Tokens that are not whole numbers are ignored.
                            If Integer.TryParse(fcScanData, Mitarbeiternummer) Then
                                Dim blmoveOn As Boolean = False
                                ' A staff number goes backwards to the devices scanned before it
                                ' that still lack one, stopping at the first row that has one:
                                ' 'G1|G2|100|G3|200' gives G1 and G2 the number 100 and G3 the
                                ' number 200.
                                For i As Integer = ScanList.Count - 1 To 0 Step -1
                                    If Not ScanList(i).MitarbeiterNummer = String.Empty Then
                                        Exit For
                                    End If
                                    ScanList(i).MitarbeiterNummer = fcScanData
                                    blmoveOn = True
                                Next

                                ' If no row took the number (empty list, or the last row already
                                ' assigned), it is held for the devices that follow. Once it has
                                ' been used, any pending number is dropped.
                                If Not blmoveOn Then
                                    MitarbeiterNummerSingle = fcScanData
                                Else
                                    MitarbeiterNummerSingle = String.Empty
                                End If

                            End If
                    End Select

                End If
            Next

            For Each ScanDataRecord In ScanList
                ' Adds the device's description and image, plus its current project if that
                ' project exists in the column list.
                Dim GerätRecord As Gerät = ProjektData.Geräte.Find(Function(fc As Gerät) fc.Nummer = ScanDataRecord.GeräteNummer)
                If Not IsNothing(GerätRecord) Then
                    ScanDataRecord.GeräteBezeichnung = GerätRecord.Bezeichnung
                    ScanDataRecord.BildPfad = GerätRecord.BildPfad
                    If Not String.IsNullOrEmpty(GerätRecord.PrjNr) Then
                        Dim Projekt As Projekt = CType(Me.radgrdcolProjekt.ItemsSource, List(Of Projekt)).Find(Function(fc As Projekt) fc.PrjNr = GerätRecord.PrjNr)
                        If Not IsNothing(Projekt) Then
                            ScanDataRecord.Projekt = Projekt.PrjNr
                            ' IndexOf on the renumbered list gives the same value as the project's
                            ' Index.
                            ScanDataRecord.ListIndexProjekt = ProjektListData.IndexOf(Projekt)
                        End If
                    End If
                End If
                ' A fresh GUID identifies the row for the delete button and lets CheckScans tell
                ' rows with the same device number apart.
                ScanDataRecord.GUID = Guid.NewGuid.ToString
                If Not ScanDataRecord.MitarbeiterNummer = String.Empty Then
                    ' Employees are looked up by number; the row gets the name and that employee's
                    ' Index.
                    Dim Mitarbeiter As Mitarbeiter = ProjektData.Mitarbeiter.Find(Function(fc As Mitarbeiter) fc.Nummer = ScanDataRecord.MitarbeiterNummer)
                    If Not IsNothing(Mitarbeiter) Then
                        ScanDataRecord.MitarbeiterName = Mitarbeiter.Name1
                        ScanDataRecord.ListIndexMitarbeiter = Mitarbeiter.Index
                    End If
                End If
            Next


            Dim MitarbeiterList As New List(Of Mitarbeiter)
            MitarbeiterList.AddRange(ProjektData.Mitarbeiter)
            ' Employees are sorted by name, with a placeholder that has an empty number at the
            ' front of the picker.
            MitarbeiterList.Sort(Function(p1, p2) p1.Name1.CompareTo(p2.Name1))
            MitarbeiterList.Insert(0, New Mitarbeiter With {.Index = 0, .Display = "Mitarbeiter auswählen" _
                                                            , .Nummer = String.Empty, .Name1 = String.Empty})
            Me.radgrdcolMitarbeiter.ItemsSource = MitarbeiterList
            Me.radgrdScanList.ItemsSource = ScanList

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes action and validity for every row from scratch, so it can be called again after a
    ''' deletion. Later checks overwrite Info from earlier ones: a duplicate message replaces a lock
    ''' message, which replaces a defect message.
    ''' </summary>
    Private Sub CheckScans()
        ' This constant True serves only as the Case values below: Case Not IsLagernd matches
        ' Lager = False, and Case IsLagernd matches Lager = True.
        Dim IsLagernd As Boolean = True
        Try
            Dim ScanList As List(Of ScanData) = CType(Me.radgrdScanList.ItemsSource, List(Of ScanData))
            Dim ProjektListData As List(Of Projekt) = CType(Me.radgrdcolProjekt.ItemsSource, List(Of Projekt))
            ' Every row starts valid, with an OK icon and no action, before the checks run.
            ScanList.ForEach(Sub(fc) fc.Info = String.Empty)
            ScanList.ForEach(Sub(fc) fc.IsValid = True)
            ScanList.ForEach(Sub(fc) fc.Info = String.Empty)
            ScanList.ForEach(Sub(fc) fc.Warning = Me.BildPfadOK)
            ScanList.ForEach(Sub(fc) fc.Aktion = String.Empty)
            ScanList.ForEach(Sub(fc) fc.AktionFullText = String.Empty)
            ' **************************
            ' Hole Gerät zum ScanEvent
            For Each fcScanData In ScanList
                ' Rows whose device is not found stay valid but get no action, so the OK handler
                ' books them neither way.
                Dim Gerät As Gerät = ProjektData.Geräte.Find(Function(fc As Gerät) fc.Nummer = fcScanData.GeräteNummer)

                If Not IsNothing(Gerät) Then

                    ' Handelt es sich noch um ein Auftrag
                    '-------------------------------------
                    ' 1. Gerät ist eingelagernt (lagernd = True)
                    ' 2. Sammel-Einlagern entspricht der Aktion [Einlagern]-> Nichts unternehmen
                    ' 3. Alle anderen -> Aktion [Auslagern] anzeigen
                    If fcScanData.Aktion = String.Empty Then
                        ' Rows from a collective slip are always check-ins, whatever the device's
                        ' stock flag says.
                        If fcScanData.ScanTypSingle.StartsWith(ScanTyp_SammelEinlagern) Then
                            fcScanData.Aktion = ScanTyp_Einlagern
                            fcScanData.AktionFullText = "Einlagern"
                        Else
                            Select Case Gerät.Lager
                                ' A device that is not in stock is checked in. Its holder is found
                                ' by matching the device's Mitarbeiter text against employee
                                ' names, and its current project is preselected.
                                Case Not IsLagernd '<---------------------------------------------------------------------------------
                                    fcScanData.Aktion = ScanTyp_Einlagern
                                    fcScanData.AktionFullText = "Einlagern"
                                    If Not String.IsNullOrEmpty(Gerät.Mitarbeiter) Then
                                        Dim Mitarbeiter As Mitarbeiter = ProjektData.Mitarbeiter.Find(Function(fc As Mitarbeiter) fc.Name1 = Gerät.Mitarbeiter)
                                        If Not IsNothing(Mitarbeiter) Then
                                            fcScanData.MitarbeiterName = Mitarbeiter.Name1
                                            fcScanData.ListIndexMitarbeiter = Mitarbeiter.Index
                                        End If
                                    End If
                                    If Not String.IsNullOrEmpty(Gerät.PrjNr) Then
                                        Dim Projekt As Projekt = ProjektListData.Find(Function(fc As Projekt) fc.PrjNr = Gerät.PrjNr)
                                        If Not IsNothing(Projekt) Then
                                            fcScanData.Projekt = Projekt.PrjNr
                                            Dim ProjektIndex As Integer = ProjektListData.IndexOf(Projekt)
                                            fcScanData.ListIndexProjekt = ProjektIndex
                                        End If
                                    End If
                                ' A device in stock is checked out. The project comes from the
                                ' scanned token minus its one-letter prefix, e.g. 'P4711' looks up
                                ' project 4711.
                                Case IsLagernd '<-------------------------------------------------------------------------------------
                                    fcScanData.Aktion = ScanTyp_Auslagern
                                    fcScanData.AktionFullText = "Auslagern"
                                    If Not fcScanData.PrjNrFromScanBuffer = String.Empty Then
                                        Dim Projekt As Projekt = ProjektListData.Find(Function(fc As Projekt) fc.PrjNr = fcScanData.PrjNrFromScanBuffer.Substring(1))
                                        If Not IsNothing(Projekt) Then
                                            fcScanData.Projekt = Projekt.PrjNr
                                            Dim ProjektIndex As Integer = ProjektListData.IndexOf(Projekt)
                                            fcScanData.ListIndexProjekt = ProjektIndex
                                        End If
                                    End If
                            End Select

                        End If
                    End If

                    ' Gerät ist defekt
                    '---------------------------------------
                    If Gerät.Defekt Then
                        ' A defective device is invalidated and loses its action, which keeps it
                        ' out of both bookings.
                        fcScanData.Info = "das Gerät wurde als defekt gekennzeichnet!"
                        If Not String.IsNullOrEmpty(Gerät.Notizen) Then
                            fcScanData.Info += " (" & Gerät.Notizen & ")"
                        End If
                        fcScanData.IsValid = False
                        fcScanData.Warning = Me.BildPfadWarning
                        fcScanData.Aktion = String.Empty
                        fcScanData.AktionFullText = String.Empty
                    End If

                    ' Lesesperre
                    '-----------
                    Dim GeräteVerwaltung As String = ProjektData.CheckDataGeräteVerwaltung(Date.Today, Gerät.FM_Index)
                    ' Any non-Nothing result from CheckDataGeräteVerwaltung for today and this
                    ' device marks the device locked; a non-empty result is appended as the
                    ' reason.
                    If Not IsNothing(GeräteVerwaltung) Then
                        fcScanData.Info = "das Gerät wurde als gesperrt gekennzeichnet!"
                        If Not String.IsNullOrEmpty(GeräteVerwaltung) Then
                            fcScanData.Info += " (" & GeräteVerwaltung & ")"
                        End If
                        fcScanData.IsValid = False
                        fcScanData.Warning = Me.BildPfadWarning
                        fcScanData.Aktion = String.Empty
                        fcScanData.AktionFullText = String.Empty
                    End If
                End If
            Next

            ' Gleiche Geräte nur einmal zulassen !!!
            For Each fcScanData In CType(Me.radgrdScanList.ItemsSource, List(Of ScanData))
                ' Every row that shares its device number with another row is flagged, all copies
                ' included, not only the later ones. Their action is not cleared here, so IsValid
                ' False alone keeps them out of the OK lists.
                If Not IsNothing(CType(Me.radgrdScanList.ItemsSource, List(Of ScanData)).Find(Function(fc As ScanData) fc.GeräteNummer = fcScanData.GeräteNummer _
                                                                                                  And fc.GUID <> fcScanData.GUID)) Then
                    fcScanData.Info = "das Gerät darf in der Liste NICHT mehrfach auftreten"
                    fcScanData.IsValid = False
                    fcScanData.Warning = Me.BildPfadWarning
                End If

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The button's Tag is expected to hold the row's GUID, which ScanDelete matches; a Tag of
    ''' Nothing throws, and the error is shown.
    ''' </summary>
    Private Sub Event_radbtnLöschen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Try
            If TypeOf sender Is RadButton Then
                Me.ScanDelete(CType(sender, RadButton).Tag.ToString)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
