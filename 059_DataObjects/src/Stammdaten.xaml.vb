' Code-behind for a WPF window, built on Telerik tile views and grids, that maintains six kinds of
' master data: employees, vehicles, devices, wage types, crews and standard projects. Each kind
' has a tile whose grid is bound to an in-memory list loaded through PlanData.ProjektData. Toolbar
' buttons, context menus and double-clicks act on whichever tile is maximized. Insert adds a
' placeholder row and opens its details, and the OK button in the details writes to the store,
' choosing update or insert from the shared _Modus field; deletes and the employee picture path
' are written at once. After every change SetStatistik refreshes the summary text of the affected
' tile, and closing the window reloads the shared lists in AppSettings.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB.Dialogs
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.COMs.ProjektData
Imports DataObjects
Imports GlobalVar
Imports SQL_DB_Interface.SQLClasses
Imports Telerik.Windows
Imports Telerik.Windows.Controls


''' <summary>
''' Two numbering schemes for the same six areas run through the class. Tiles and summaries use 0 to
''' 5: employee, vehicle, device, wage type, crew, standard project. This covers _DefaultResource
''' and SetStatistik. CheckInputStammdaten uses 1 to 6 in the same order. Mixing them up validates
''' one kind of row with the rules of another.
''' </summary>
Public Class Stammdaten

#Region "Properties"
    ''' <summary>
    ''' The details' OK handlers branch on these two values: Edit sends the selected row to an
    ''' update call and Insert sends it to an insert call. The Cancel handlers use Insert to decide
    ''' whether the row is an unsaved placeholder that must be removed from the list.
    ''' </summary>
    Private Enum ModusTyp
        Edit = 1
        Insert = 2
    End Enum
    ''' <summary>
    ''' Held as Integer and compared against ModusTyp. It starts at 0, which matches neither member,
    ''' so an OK before any edit or insert action only validates and writes nothing. Every entry
    ''' point that opens details for editing or inserting sets it first, and the OK/Cancel handlers
    ''' read it later.
    ''' </summary>
    Private _Modus As Integer
    ''' <summary>
    ''' Tile index in the 0 to 5 scheme, read once in the Loaded handler to pick the tile that
    ''' starts maximized. A value outside 0 to 5 matches no case there, so every tile keeps the
    ''' state it has in the markup.
    ''' </summary>
    Private _DefaultResource As Integer

    ''' <summary>
    ''' These lists are the ItemsSource of the grids. Adding or removing items and then calling
    ''' Rebind is how a grid changes. Replacing a list with a freshly loaded one also needs the
    ''' grid's ItemsSource reassigned, as the reload paths do.
    ''' </summary>
    Private _StammMitarbeiter As List(Of DataObjectMitarbeiter)
    Private _StammFahrzeuge As List(Of DataObjectFahrzeugMaschine)
    Private _StammMaschinen As List(Of DataObjectFahrzeugMaschine)
    ''' <summary>
    ''' Wage types are an ObservableCollection and the other kinds are plain Lists. That is why
    ''' CheckInputStammdaten casts the wage-type grid's source differently and filters with Where
    ''' instead of FindAll.
    ''' </summary>
    Private _StammLohnarten As ObjectModel.ObservableCollection(Of DataObjectLohnart)
    ''' <summary>
    ''' Left Nothing by GetDataStammdaten and filled only when the crew tile is maximized. Until
    ''' then SetStatistik falls back to AppSettings.Kolonnen, and crew insert, delete and cancel
    ''' need this list to exist.
    ''' </summary>
    Private _StammKolonnen As List(Of DataObjectKolonne)
    Private _StammProjekteStandard As List(Of DataObjectProjektStandard)

    Private _ResetNummer As String
    Private _ResetName1 As String
    Private _ResetAktiv As Boolean
    Private _ResetDatumEintritt As Date?
    Private _ResetDatumAustritt As Date?
    Private _ResetGeburtstag As Date?
    Private _ResetStatus As Integer
#End Region

#Region "Window-Handling"
    ''' <summary>
    ''' The optional argument chooses the tile that starts maximized, in the 0 to 5 scheme; calling
    ''' without it opens the employee tile.
    ''' </summary>
    Public Sub New(Optional pintResourceTyp As Integer = 0)

        InitializeComponent()
        If Not IsNothing(pintResourceTyp) Then
            _DefaultResource = pintResourceTyp
        End If

    End Sub

    ''' <summary>
    ''' Keeps a tile's fluid content in step with its tile state: Maximized shows the Large content,
    ''' Minimized the Small one and Restored the Normal one. A source that is not a tile view item,
    ''' or content that is not a RadFluidContentControl, is ignored.
    ''' </summary>
    Private Sub Event_radtivStammdaten_TileStateChanged(sender As Object, e As RadRoutedEventArgs)
        Try
            Dim myTileViewItem As Telerik.Windows.Controls.RadTileViewItem = TryCast(e.Source, Telerik.Windows.Controls.RadTileViewItem)
            If Not myTileViewItem Is Nothing Then
                Dim myRadFluidContentControl As RadFluidContentControl = TryCast(myTileViewItem.Content, Telerik.Windows.Controls.RadFluidContentControl)
                If Not myRadFluidContentControl Is Nothing Then
                    Select Case myTileViewItem.TileState
                        Case TileViewItemState.Maximized
                            myRadFluidContentControl.State = FluidContentControlState.Large
                        Case TileViewItemState.Minimized
                            myRadFluidContentControl.State = FluidContentControlState.Small
                        Case TileViewItemState.Restored
                            myRadFluidContentControl.State = FluidContentControlState.Normal
                    End Select
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' After the window closes, the employee, vehicle, device and wage-type lists in AppSettings
    ''' are read again from the store, so they reflect what was saved here. The second flag passed
    ''' to the employee and vehicle/device loaders differs from the one GetDataStammdaten uses for
    ''' the grids, so these are separate loads, not the grid lists.
    ''' </summary>
    Private Sub Event_Stammdaten_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            AppSettings.Mitarbeiter = PlanData.ProjektData.GetDataMitarbeiter(False, True)
            AppSettings.Fahrzeuge = PlanData.ProjektData.GetDataFahrzeugeMaschinen(True, True)
            AppSettings.Maschinen = PlanData.ProjektData.GetDataFahrzeugeMaschinen(False, True)
            AppSettings.Lohnarten = PlanData.ProjektData.GetDataLohnarten()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_Stammdaten_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' One tile is maximized and the other five minimized, and the chosen tile's fluid
            ' content is forced to Large directly. For example, New(3) opens with the wage-type
            ' tile maximized and all others small.
            Select Case _DefaultResource
                Case 0
                    radtivitmMitarbeiter.TileState = TileViewItemState.Maximized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmLohnart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    radtivitmProjektStandard.TileState = TileViewItemState.Minimized
                    TryCast(radtivitmMitarbeiter.Content, RadFluidContentControl).State = FluidContentControlState.Large
                Case 1
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Maximized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmLohnart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    radtivitmProjektStandard.TileState = TileViewItemState.Minimized
                    TryCast(radtivitmFahrzeug.Content, RadFluidContentControl).State = FluidContentControlState.Large
                Case 2
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Maximized
                    radtivitmLohnart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    radtivitmProjektStandard.TileState = TileViewItemState.Minimized
                    TryCast(radtivitmMaschine.Content, RadFluidContentControl).State = FluidContentControlState.Large
                Case 3
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmLohnart.TileState = TileViewItemState.Maximized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    radtivitmProjektStandard.TileState = TileViewItemState.Minimized
                    TryCast(radtivitmLohnart.Content, RadFluidContentControl).State = FluidContentControlState.Large
                Case 4
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmLohnart.TileState = TileViewItemState.Minimized
                    ' Setting the crew tile to Maximized raises radtivitmKolonne_TileStateChanged,
                    ' which is where _StammKolonnen gets loaded and bound.
                    radtivitmKolonne.TileState = TileViewItemState.Maximized
                    radtivitmProjektStandard.TileState = TileViewItemState.Minimized
                    TryCast(radtivitmKolonne.Content, RadFluidContentControl).State = FluidContentControlState.Large
                Case 5
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmLohnart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    radtivitmProjektStandard.TileState = TileViewItemState.Maximized
                    TryCast(radtivitmProjektStandard.Content, RadFluidContentControl).State = FluidContentControlState.Large
            End Select
            ' Order matters here. The menubar handlers are attached first. GetDataStammdaten must
            ' run before SetStatistik, because SetStatistik reads Count on the lists, and they are
            ' Nothing until loaded.
            AddEventHandler()

            InitControls()
            GetDataStammdaten()
            SetStatistik()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Employee and wage-type editing is switched off in this window. Their context-menu entries
    ''' and the edit, delete and insert buttons on their own menubars are disabled, and an
    ''' information text is shown. Menubars of the other four tiles keep all buttons enabled.
    ''' </summary>
    Private Sub InitControls()
        Try
            'Mitarbeiter
            radmnuMitarbeiterEdit.IsEnabled = False
            radmnuMitarbeiterDelete.IsEnabled = False
            radmnuMitarbeiterAdd.IsEnabled = False
            txbVelvelorInfoMitarb.Visibility = Visibility.Visible
            With StammMenubarMitarbeiter
                .btnPositionEdit.IsEnabled = False
                .btnPositionDelete.IsEnabled = False
                .btnPositionInsert.IsEnabled = False
            End With

            'Lohnarten
            radmnuLohnArtEdit.IsEnabled = False
            radmnuLohnartDelete.IsEnabled = False
            radmnuLohnArtAdd.IsEnabled = False
            txbVelvelorInfoLohnart.Visibility = Visibility.Visible
            With StammMenubarLohnArt
                .btnPositionDelete.IsEnabled = False
                .btnPositionEdit.IsEnabled = False
                .btnPositionInsert.IsEnabled = False
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes summary panels: pintTyp 0 refreshes all six, 1 to 5 refresh only vehicles,
    ''' devices, wage types, crews or standard projects. Each block writes a count line and, below
    ''' it, the names of up to cintMaxCount rows, one per line. Because the employee block runs only
    ''' for 0, employee changes call SetStatistik without an argument and so refresh every panel.
    ''' </summary>
    Private Sub SetStatistik(Optional pintTyp As Integer = 0)
        Try
            Const cintMaxCount As Integer = 10
            Dim intCount As Integer

            If pintTyp = 0 Or pintTyp = 0 Then
                ' With an empty list only the count text changes to the "none" message; the name
                ' list text box is not touched.
                If _StammMitarbeiter.Count = 0 Then
                    txbMitarbeiterInfo.Text = "keine Mitarbeiter..."
                Else
                    txbMitarbeiterInfo.Text = _StammMitarbeiter.Count.ToString & " Mitarbeiter..."
                    txbMitarbeiterList.Text = ""
                    ' Trace of the limit: intCount starts at 1 and grows after each name. After
                    ' the 10th name it is 11, which exceeds 10, so "..." is appended and the loop
                    ' stops. With 3 rows all 3 names show and no dots; exactly 10 rows still end
                    ' with "...".
                    intCount = 1
                    For Each cMitarbeiter As DataObjectMitarbeiter In _StammMitarbeiter
                        txbMitarbeiterList.Text = txbMitarbeiterList.Text & cMitarbeiter.Name1 & System.Environment.NewLine
                        intCount = intCount + 1
                        If intCount > cintMaxCount Then txbMitarbeiterList.Text = txbMitarbeiterList.Text & "..." : Exit For
                    Next
                End If
            End If

            If pintTyp = 0 Or pintTyp = 1 Then
                If _StammFahrzeuge.Count = 0 Then
                    txbFahrzeugInfo.Text = "keine Fahrzeuge..."
                Else
                    txbFahrzeugInfo.Text = _StammFahrzeuge.Count.ToString & " Fahrzeuge..."
                    txbFahrzeugList.Text = ""
                    intCount = 1
                    For Each cFahrzeug As DataObjectFahrzeugMaschine In _StammFahrzeuge
                        txbFahrzeugList.Text = txbFahrzeugList.Text & cFahrzeug.Bezeichnung & System.Environment.NewLine
                        intCount = intCount + 1
                        If intCount > cintMaxCount Then txbFahrzeugList.Text = txbFahrzeugList.Text & "..." : Exit For
                    Next
                End If
            End If

            If pintTyp = 0 Or pintTyp = 2 Then
                If _StammMaschinen.Count = 0 Then
                    txbMaschinenInfo.Text = "keine Geräte..."
                Else
                    txbMaschinenInfo.Text = _StammMaschinen.Count.ToString & " Geräte..."
                    txbMaschinenList.Text = ""
                    intCount = 1
                    For Each cMaschine As DataObjectFahrzeugMaschine In _StammMaschinen
                        txbMaschinenList.Text = txbMaschinenList.Text & cMaschine.Bezeichnung & System.Environment.NewLine
                        intCount = intCount + 1
                        If intCount > cintMaxCount Then txbMaschinenList.Text = txbMaschinenList.Text & "..." : Exit For
                    Next
                End If
            End If

            If pintTyp = 0 Or pintTyp = 3 Then
                If _StammLohnarten.Count = 0 Then
                    txbLohnartInfo.Text = "keine Lohnarten..."
                Else
                    txbLohnartInfo.Text = _StammLohnarten.Count.ToString & " Lohnarten..."
                    txbLohnartList.Text = ""
                    intCount = 1
                    For Each cLohnart As DataObjectLohnart In _StammLohnarten
                        txbLohnartList.Text = txbLohnartList.Text & cLohnart.Bezeichnung & System.Environment.NewLine
                        intCount = intCount + 1
                        If intCount > cintMaxCount Then txbLohnartList.Text = txbLohnartList.Text & "..." : Exit For
                    Next
                End If
            End If

            ' Crews are read from _StammKolonnen when the crew tile has loaded it, otherwise from
            ' the shared AppSettings.Kolonnen. The count shown before the tile is first maximized
            ' therefore comes from the shared list.
            If pintTyp = 0 Or pintTyp = 4 Then
                Dim lstKolonnen As List(Of DataObjectKolonne)
                If IsNothing(_StammKolonnen) Then
                    lstKolonnen = AppSettings.Kolonnen
                Else
                    lstKolonnen = _StammKolonnen
                End If
                If lstKolonnen.Count = 0 Then
                    txbKolonneInfo.Text = "keine Kolonnen..."
                Else
                    txbKolonneInfo.Text = lstKolonnen.Count.ToString & " Kolonnen..."
                    txbKolonneList.Text = ""
                    intCount = 1
                    For Each cKolonne As DataObjectKolonne In lstKolonnen
                        txbKolonneList.Text = txbKolonneList.Text & cKolonne.Bezeichnung & System.Environment.NewLine
                        intCount = intCount + 1
                        If intCount > cintMaxCount Then txbKolonneList.Text = txbKolonneList.Text & "..." : Exit For
                    Next
                End If
            End If

            ' Same fallback for standard projects: AppSettings.ProjektListStandard is used only
            ' while _StammProjekteStandard is still Nothing, which is the case if the call in
            ' GetDataStammdaten failed.
            If pintTyp = 0 Or pintTyp = 5 Then
                Dim lstProjekte As List(Of DataObjectProjektStandard)
                If IsNothing(_StammProjekteStandard) Then
                    lstProjekte = AppSettings.ProjektListStandard
                Else
                    lstProjekte = _StammProjekteStandard
                End If
                If lstProjekte.Count = 0 Then
                    txbProjektStandardInfo.Text = "keine Standardprojekte..."
                Else
                    txbProjektStandardInfo.Text = lstProjekte.Count.ToString & " Standardprojekte..."
                    txbProjektStandardList.Text = ""
                    intCount = 1
                    For Each cPrjStd As DataObjectProjektStandard In lstProjekte
                        txbProjektStandardList.Text = txbProjektStandardList.Text & cPrjStd.Bezeichnung & System.Environment.NewLine
                        intCount = intCount + 1
                        If intCount > cintMaxCount Then txbProjektStandardList.Text = txbProjektStandardList.Text & "..." : Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Control Updates"
    ''' <summary>
    ''' Each tile has its own menubar control, but all six route every button to the same four
    ''' handlers. Those handlers ignore the sender and act on whichever tile is maximized.
    ''' AddHandler attaches a further delegate each time it runs, so calling this method twice would
    ''' make every click run its action twice.
    ''' </summary>
    Private Sub AddEventHandler()
        Try
            'Anzeigen
            AddHandler StammMenubarMitarbeiter.btnPositionEdit.Click, AddressOf Event_btnPositionEdit_Click
            AddHandler StammMenubarFahrzeug.btnPositionEdit.Click, AddressOf Event_btnPositionEdit_Click
            AddHandler StammMenubarMaschine.btnPositionEdit.Click, AddressOf Event_btnPositionEdit_Click
            AddHandler StammMenubarLohnArt.btnPositionEdit.Click, AddressOf Event_btnPositionEdit_Click
            AddHandler StammMenubarKolonne.btnPositionEdit.Click, AddressOf Event_btnPositionEdit_Click
            AddHandler StammMenubarProjektStandard.btnPositionEdit.Click, AddressOf Event_btnPositionEdit_Click

            AddHandler StammMenubarMitarbeiter.btnPositionDelete.Click, AddressOf Event_btnPositionDelete_Click
            AddHandler StammMenubarFahrzeug.btnPositionDelete.Click, AddressOf Event_btnPositionDelete_Click
            AddHandler StammMenubarMaschine.btnPositionDelete.Click, AddressOf Event_btnPositionDelete_Click
            AddHandler StammMenubarLohnArt.btnPositionDelete.Click, AddressOf Event_btnPositionDelete_Click
            AddHandler StammMenubarKolonne.btnPositionDelete.Click, AddressOf Event_btnPositionDelete_Click
            AddHandler StammMenubarProjektStandard.btnPositionDelete.Click, AddressOf Event_btnPositionDelete_Click

            AddHandler StammMenubarMitarbeiter.btnPositionInsert.Click, AddressOf Event_btnPositionInsert_Click
            AddHandler StammMenubarFahrzeug.btnPositionInsert.Click, AddressOf Event_btnPositionInsert_Click
            AddHandler StammMenubarMaschine.btnPositionInsert.Click, AddressOf Event_btnPositionInsert_Click
            AddHandler StammMenubarLohnArt.btnPositionInsert.Click, AddressOf Event_btnPositionInsert_Click
            AddHandler StammMenubarKolonne.btnPositionInsert.Click, AddressOf Event_btnPositionInsert_Click
            AddHandler StammMenubarProjektStandard.btnPositionInsert.Click, AddressOf Event_btnPositionInsert_Click

            AddHandler StammMenubarMitarbeiter.btnExit.Click, AddressOf Event_btnExit_Click
            AddHandler StammMenubarFahrzeug.btnExit.Click, AddressOf Event_btnExit_Click
            AddHandler StammMenubarMaschine.btnExit.Click, AddressOf Event_btnExit_Click
            AddHandler StammMenubarLohnArt.btnExit.Click, AddressOf Event_btnExit_Click
            AddHandler StammMenubarKolonne.btnExit.Click, AddressOf Event_btnExit_Click
            AddHandler StammMenubarProjektStandard.btnExit.Click, AddressOf Event_btnExit_Click

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Select Case True runs the first case whose condition is True, so the maximized tile decides
    ''' which grid is used. _Modus is set to Edit before dispatch, so a later OK in the opened
    ''' details calls an update, not an insert. The employee branch uses its own method, which only
    ''' collapses details and shows a notice.
    ''' </summary>
    Private Sub Event_btnPositionEdit_Click(sender As Object, e As RoutedEventArgs)
        _Modus = ModusTyp.Edit
        Try
            Select Case True
                Case radtivitmMitarbeiter.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetailsMitarbeiter()
                Case radtivitmFahrzeug.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetails(radgrdFahrzeug)
                Case radtivitmMaschine.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetails(radgrdMaschine)
                Case radtivitmLohnart.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetails(radgrdLohnArt)
                Case radtivitmKolonne.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetails(radgrdKolonne)
                Case radtivitmProjektStandard.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetails(radgrdProjektStandard)
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches to the delete routine of the maximized tile. Deletes write to the store directly
    ''' and do not depend on _Modus, so the mode is left unchanged.
    ''' </summary>
    Private Sub Event_btnPositionDelete_Click(sender As Object, e As RoutedEventArgs)
        Try
            Select Case True
                Case radtivitmMitarbeiter.TileState = TileViewItemState.Maximized
                    MitarbeiterDelete()
                Case radtivitmFahrzeug.TileState = TileViewItemState.Maximized
                    FahrzeugDelete()
                Case radtivitmMaschine.TileState = TileViewItemState.Maximized
                    MaschineDelete()
                Case radtivitmLohnart.TileState = TileViewItemState.Maximized
                    LohnArtDelete()
                Case radtivitmKolonne.TileState = TileViewItemState.Maximized
                    KolonneDelete()
                Case radtivitmProjektStandard.TileState = TileViewItemState.Maximized
                    ProjektStandardDelete()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Insert mode and dispatches on the maximized tile. Vehicles and devices share one
    ''' routine, told apart by 1 for vehicle and 2 for device, which is also the resource type
    ''' passed on to obtain a new index.
    ''' </summary>
    Private Sub Event_btnPositionInsert_Click(sender As Object, e As RoutedEventArgs)
        _Modus = ModusTyp.Insert
        Try
            Select Case True
                Case radtivitmMitarbeiter.TileState = TileViewItemState.Maximized
                    MitarbeiterInsert()
                Case radtivitmFahrzeug.TileState = TileViewItemState.Maximized
                    FahrzeugMaschineInsert(1)
                Case radtivitmMaschine.TileState = TileViewItemState.Maximized
                    FahrzeugMaschineInsert(2)
                Case radtivitmLohnart.TileState = TileViewItemState.Maximized
                    LohnArtInsert()
                Case radtivitmKolonne.TileState = TileViewItemState.Maximized
                    KolonneInsert()
                Case radtivitmProjektStandard.TileState = TileViewItemState.Maximized
                    ProjektStandardInsert()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected vehicle after a Yes/No confirmation. The store is updated first, then
    ''' the row leaves the in-memory list and the grid is rebound. If the store call throws, the
    ''' Catch shows the error and the row stays in the grid. The Finally sets Cursor to Nothing,
    ''' restoring the default cursor on every path.
    ''' </summary>
    Private Sub FahrzeugDelete()
        Try

            If IsNothing(radgrdFahrzeug.SelectedItem) Then Exit Sub

            Dim lobjFahrzeug As DataObjectFahrzeugMaschine = CType(radgrdFahrzeug.SelectedItem, DataObjectFahrzeugMaschine)
            Dim res = MessageBox.Show("Wollen Sie das Fahrzeug: " & lobjFahrzeug.Bezeichnung & " löschen?", "Fahrzeug-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            PlanData.ProjektData.DeleteFahrzeugMaschine(lobjFahrzeug.FM_Index)
            _StammFahrzeuge.Remove(lobjFahrzeug)
            radgrdFahrzeug.Rebind()

            SetStatistik(1)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Devices share the vehicle delete call keyed by FM_Index; only the grid, the list and the
    ''' summary refreshed (2) differ.
    ''' </summary>
    Private Sub MaschineDelete()
        Try

            If IsNothing(radgrdMaschine.SelectedItem) Then Exit Sub

            Dim lobjFahrzeug As DataObjectFahrzeugMaschine = CType(radgrdMaschine.SelectedItem, DataObjectFahrzeugMaschine)
            Dim res = MessageBox.Show("Wollen Sie das Gerät: " & lobjFahrzeug.Bezeichnung & " löschen?", "Geräte-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            PlanData.ProjektData.DeleteFahrzeugMaschine(lobjFahrzeug.FM_Index)
            _StammMaschinen.Remove(lobjFahrzeug)
            radgrdMaschine.Rebind()

            SetStatistik(2)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Removes the crew from _StammKolonnen, the list the crew grid is bound to once the crew tile
    ''' has been maximized. The summary for crews (4) is refreshed afterwards.
    ''' </summary>
    Private Sub KolonneDelete()
        Try

            If IsNothing(radgrdKolonne.SelectedItem) Then Exit Sub

            Dim lobjKolonne As DataObjectKolonne = CType(radgrdKolonne.SelectedItem, DataObjectKolonne)
            Dim res = MessageBox.Show("Wollen Sie die Kolonne: " & lobjKolonne.Bezeichnung & " löschen?", "Kolonnen-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            PlanData.ProjektData.DeleteKolonne(lobjKolonne.KO_Index)
            _StammKolonnen.Remove(lobjKolonne)
            radgrdKolonne.Rebind()

            SetStatistik(4)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    Private Sub ProjektStandardDelete()
        Try

            If IsNothing(radgrdProjektStandard.SelectedItem) Then Exit Sub

            Dim lobjProjektStd As DataObjectProjektStandard = CType(radgrdProjektStandard.SelectedItem, DataObjectProjektStandard)

            ' Rows flagged Fix are built-in standard projects. They are refused before any
            ' confirmation is asked, and SelectRowAndOpenDetails applies the same rule to editing.
            If lobjProjektStd.Fix Then
                MessageBox.Show("Standardprojekt: " & lobjProjektStd.Bezeichnung & " kann nicht gelöscht werden.", "Standardprojekt-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim res = MessageBox.Show("Wollen Sie das Standardprojekt: " & lobjProjektStd.Bezeichnung & " löschen?", "Standardprojekt-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            Dim blnProceed As Boolean = True
            Dim dateLastOccurence As Date
            Dim intCount As Integer = 0
            ' A second confirmation is asked only when the assignment lookup returns True. The
            ' message then reports the count and the last date that the call supplies through the
            ' two variables passed in, with the date formatted as dd.MM.yy. When the lookup
            ' returns False, the first Yes is enough to delete.
            If PlanData.ProjektData.GetStandardprojektZuordnung(lobjProjektStd.StdPrjIndex, dateLastOccurence, intCount) Then
                If MessageBox.Show("Das Standardprojekt: " & lobjProjektStd.Bezeichnung & " wurde in der Tagesplanung insgesamt " & intCount.ToString & " mal zugeordnet (zuletzt am: " & dateLastOccurence.ToString("dd.MM.yy") & ")." & vbCrLf &
                                   "Wollen Sie das Standardprojekt jetzt löschen und die Zuordnungen zurücksetzen?", lobjProjektStd.Bezeichnung & " löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                    blnProceed = False
                End If
            End If

            ' Only when both confirmations were accepted is the project deleted in the store,
            ' removed from the list and dropped from the grid and the summary.
            If blnProceed Then
                PlanData.ProjektData.DeleteStandardProjekt(lobjProjektStd.StdPrjIndex)
                _StammProjekteStandard.Remove(lobjProjektStd)
                radgrdProjektStandard.Rebind()
                SetStatistik(5)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The wage type is removed from the collection only when the store call returns True;
    ''' otherwise the row stays. The summary is recalculated in both cases.
    ''' </summary>
    Private Sub LohnArtDelete()
        Try

            If IsNothing(radgrdLohnArt.SelectedItem) Then Exit Sub

            Dim lobjOneLohnArt As DataObjectLohnart = CType(radgrdLohnArt.SelectedItem, DataObjectLohnart)
            Dim res = MessageBox.Show("Wollen Sie die Lohnart: " & lobjOneLohnArt.Bezeichnung & " löschen?", "Lohnarten-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            If PlanData.ProjektData.DeleteLohnart(lobjOneLohnArt.RecordNr, lobjOneLohnArt.Bezeichnung) Then
                _StammLohnarten.Remove(lobjOneLohnArt)
                radgrdLohnArt.Rebind()
            End If

            SetStatistik(3)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Employees may be deleted only after they have left. The exit date must be set and must lie
    ''' at least two years in the past; otherwise an information message replaces the confirmation.
    ''' </summary>
    Private Sub MitarbeiterDelete()
        Try
            If IsNothing(radgrdMitarbeiter.SelectedItem) Then Exit Sub

            Dim lobjMitarbeiter As DataObjectMitarbeiter = CType(radgrdMitarbeiter.SelectedItem, DataObjectMitarbeiter)

            Dim blnDel As Boolean = True
            ' An employee without an exit date is still active and can never be deleted here.
            If IsNothing(lobjMitarbeiter.DatumAustritt) Then
                blnDel = False
            Else
                Dim dateAustritt As Date = CDate(lobjMitarbeiter.DatumAustritt)
                ' DateAdd moves the exit date forward two years, and deletion is blocked while
                ' that date is after today. For example, an exit exactly two years before today
                ' gives today, which is not greater than today, so deletion is allowed. An exit
                ' one day less than two years ago is refused.
                If DateAdd(DateInterval.Year, 2, dateAustritt) > Date.Today Then
                    blnDel = False
                End If
            End If

            If blnDel Then
                Dim res = MessageBox.Show("Wollen Sie den Mitarbeiter: " & lobjMitarbeiter.Name1 & " löschen?", "Mitarbeiter-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
                If res <> MessageBoxResult.Yes Then Exit Sub

                PlanData.ProjektData.DeleteMitarbeiter(lobjMitarbeiter.Nummer)
                _StammMitarbeiter.Remove(lobjMitarbeiter)
                radgrdMitarbeiter.Rebind()
                ' SetStatistik is called with no argument because the employee panel is refreshed
                ' only for type 0.
                SetStatistik()
            Else
                MessageBox.Show("Mitarbeiter dürfen frühestens 2 Jahre nach dem Austritt gelöscht werden.", "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Creates a placeholder vehicle (pintTyp 1) or device (2) in memory, selects it and opens its
    ''' details. Nothing is stored yet: the OK handler inserts it because _Modus is Insert, and
    ''' Cancel removes it again.
    ''' </summary>
    Private Sub FahrzeugMaschineInsert(pintTyp As Integer)
        Try
            Dim strTyp As String = CStr(IIf(pintTyp = 1, "Fahrzeug", "Gerät"))
            ' IIf evaluates both branches before choosing, so both _StammFahrzeuge and
            ' _StammMaschinen must be loaded even though only one count is used.
            Dim intNumOf As Integer = CInt(IIf(pintTyp = 1, _StammFahrzeuge.Count, _StammMaschinen.Count))
            Dim res = MessageBox.Show("Wollen Sie ein neues " & strTyp & " hinzufügen?", strTyp & "-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            Me.Cursor = Cursors.Wait

            ' The new index comes from PlanBZPData for the given resource type. If that call
            ' fails, GetNewFMIndex shows the error and returns 0, and the row is created with
            ' index 0.
            Dim lintNewFMIndex As Long = GetNewFMIndex(pintTyp)

            Dim lobjFahrzeug As New DataObjectFahrzeugMaschine
            With lobjFahrzeug
                .Anzeigen = True
                ' The default name counts from the current list size. For example, with 3 vehicles
                ' the new row is called "Fahrzeug-4"; the same counting gives devices "Gerät-"
                ' plus the next number.
                .Bezeichnung = strTyp & "-" & (intNumOf + 1).ToString
                .FM_Index = CInt(lintNewFMIndex)
                .FahrerNummer = ""
                ' The new row has no driver: an empty driver number and index -1. Its choice list
                ' for the driver combo box is AppSettings.Mitarbeiter.
                .FahrerIndex = -1
                .FahrerList = AppSettings.Mitarbeiter
            End With

            If pintTyp = 1 Then
                _StammFahrzeuge.Add(lobjFahrzeug)
                With radgrdFahrzeug
                    .Rebind()
                    ' The new row is always the last list item. Selecting it, scrolling it into
                    ' view and calling UpdateLayout generates its row container, so the
                    ' ContainerFromItem lookup in SelectRowAndOpenDetails can find it; without a
                    ' generated row that lookup returns Nothing and no details open.
                    .SelectedItem = _StammFahrzeuge(_StammFahrzeuge.Count - 1)
                    .BringIndexIntoView(_StammFahrzeuge.Count - 1)
                    .ScrollIndexIntoView(_StammFahrzeuge.Count - 1)
                    .UpdateLayout()
                End With
                SelectRowAndOpenDetails(radgrdFahrzeug)
                SetStatistik(1)
            Else
                _StammMaschinen.Add(lobjFahrzeug)
                With radgrdMaschine
                    .Rebind()
                    .SelectedItem = _StammMaschinen(_StammMaschinen.Count - 1)
                    .BringIndexIntoView(_StammMaschinen.Count - 1)
                    .ScrollIndexIntoView(_StammMaschinen.Count - 1)
                    .UpdateLayout()
                End With
                SelectRowAndOpenDetails(radgrdMaschine)
                SetStatistik(2)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a placeholder wage type with the lowest free numeric Nummer and a RecordNr one above
    ''' the current maximum. The name counts from the collection size, so with 5 wage types it
    ''' becomes "Lohnart-6". Opening its details then only shows the notice, because wage types are
    ''' not edited here.
    ''' </summary>
    Private Sub LohnArtInsert()
        Try
            Dim intNumOf As Integer = _StammLohnarten.Count
            Dim res = MessageBox.Show("Wollen Sie eine neue Lohnart hinzufügen?", "Lohnart-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            Me.Cursor = Cursors.Wait

            Dim strNewNr As String = GetNewLohnartNummer()
            Dim intRecordNr As Integer = GetNewRecordNr()

            Dim lobjLohnart As New DataObjectLohnart
            lobjLohnart.RecordNr = intRecordNr
            lobjLohnart.Bezeichnung = "Lohnart-" & (intNumOf + 1).ToString
            lobjLohnart.Nummer = strNewNr
            _StammLohnarten.Add(lobjLohnart)

            With radgrdLohnArt
                .Rebind()
                .SelectedItem = _StammLohnarten(_StammLohnarten.Count - 1)
                .BringIndexIntoView(_StammLohnarten.Count - 1)
                .ScrollIndexIntoView(_StammLohnarten.Count - 1)
                .UpdateLayout()
            End With
            SelectRowAndOpenDetails(radgrdLohnArt)
            SetStatistik(3)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a placeholder crew with KO_Index one above the highest index in the crew grid. The
    ''' default name counts from _StammKolonnen, so the crew tile must have loaded that list; with 2
    ''' crews the name becomes "Kolonne-3".
    ''' </summary>
    Private Sub KolonneInsert()
        Try
            Dim intNumOf As Integer = _StammKolonnen.Count
            Dim res = MessageBox.Show("Wollen Sie eine neue Kolonne hinzufügen?", "Kolonne-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            Me.Cursor = Cursors.Wait
            Dim lintNewKOIndex As Integer = CInt(GetNewKOIndex())

            ' Each employee is copied into a new object carrying only name, number and Checked =
            ' False. The new crew starts with no member ticked, and ticking members in its details
            ' does not touch the shared AppSettings objects.
            Dim lstMitarbeiter As New List(Of DataObjectMitarbeiter)
            For Each cMitarbeiter As DataObjectMitarbeiter In AppSettings.Mitarbeiter
                Dim cNew As New DataObjectMitarbeiter With {.Name1 = cMitarbeiter.Name1, .Nummer = cMitarbeiter.Nummer, .Checked = False}
                lstMitarbeiter.Add(cNew)
            Next

            Dim lobjKolonne As New DataObjectKolonne
            With lobjKolonne
                .KO_Index = lintNewKOIndex
                .Bezeichnung = "Kolonne-" & (intNumOf + 1).ToString
                ' "???" is only a placeholder. It passes the non-empty check in
                ' CheckInputStammdaten, which compares crew names but not short names for
                ' duplicates.
                .Kurzbezeichnung = "???"
                .Mitarbeiter = lstMitarbeiter
            End With

            _StammKolonnen.Add(lobjKolonne)

            With radgrdKolonne
                .Rebind()
                .SelectedItem = _StammKolonnen(_StammKolonnen.Count - 1)
                .BringIndexIntoView(_StammKolonnen.Count - 1)
                .ScrollIndexIntoView(_StammKolonnen.Count - 1)
                .UpdateLayout()
            End With
            SelectRowAndOpenDetails(radgrdKolonne)
            SetStatistik(4)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds an editable placeholder standard project (Fix False), valid for both employees and
    ''' vehicles/devices, with an index from GetNewStdPrjIndex. Its short name "???" is checked for
    ''' duplicates on OK, so it is rejected while another project already uses "???".
    ''' </summary>
    Private Sub ProjektStandardInsert()
        Try

            Dim intNumOf As Integer = _StammProjekteStandard.Count
            Dim res = MessageBox.Show("Wollen Sie ein neues Standardprojekt hinzufügen?", "Standardprojekt-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            Me.Cursor = Cursors.Wait
            Dim lintNewStPrjIndex As Integer = GetNewStdPrjIndex()

            Dim lobjPrjStd As New DataObjectProjektStandard
            With lobjPrjStd
                .StdPrjIndex = lintNewStPrjIndex
                .Bezeichnung = "Standardprojekt-" & (intNumOf + 1).ToString
                .Fix = False
                .KurzBezeichnung = "???"
                .GültigMitarbeiter = True
                .GültigFahrzeugGerät = True
            End With

            _StammProjekteStandard.Add(lobjPrjStd)

            With radgrdProjektStandard
                .Rebind()
                .SelectedItem = _StammProjekteStandard(_StammProjekteStandard.Count - 1)
                .BringIndexIntoView(_StammProjekteStandard.Count - 1)
                .ScrollIndexIntoView(_StammProjekteStandard.Count - 1)
                .UpdateLayout()
            End With
            SelectRowAndOpenDetails(radgrdProjektStandard)
            SetStatistik(5)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Creates a placeholder employee with the lowest free numeric personnel number, for example
    ''' "0003", named "Mitarbeiter-0003", entered today, active and without an exit date. The
    ''' RecordNr comes from the store. The follow-up call collapses open details and shows the
    ''' employee notice rather than opening the new row.
    ''' </summary>
    Private Sub MitarbeiterInsert()
        Try
            Dim res = MessageBox.Show("Wollen Sie einen neuen Mitarbeiter hinzufügen?", "Mitarbeiter-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If res <> MessageBoxResult.Yes Then Exit Sub

            Me.Cursor = Cursors.Wait
            Dim strPersonalnummer As String = GetNewPersonalNummer()

            Dim lobjNewMitarbeiter As New DataObjectMitarbeiter
            With lobjNewMitarbeiter
                .Aktiv = True
                .DatumAustritt = Nothing
                .DatumEintritt = Date.Today
                .Name1 = "Mitarbeiter-" & strPersonalnummer
                .Nummer = strPersonalnummer
            End With
            lobjNewMitarbeiter.RecordNr = PlanData.ProjektData.GetNewRecordNrMitarbeiter()

            _StammMitarbeiter.Add(lobjNewMitarbeiter)

            With radgrdMitarbeiter
                .Rebind()
                .SelectedItem = _StammMitarbeiter(_StammMitarbeiter.Count - 1)
                .BringIndexIntoView(_StammMitarbeiter.Count - 1)
                .ScrollIndexIntoView(_StammMitarbeiter.Count - 1)
                .UpdateLayout()
            End With
            SelectRowAndOpenDetailsMitarbeiter()
            SetStatistik()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Closing raises the Closed handler, which reloads the shared AppSettings lists.
    ''' </summary>
    Private Sub Event_btnExit_Click(sender As Object, e As RoutedEventArgs)
        Try
            Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Get New Data"
    ''' <summary>
    ''' The integer code is cast straight to ResourceTyp, so 1 and 2 must match the vehicle and
    ''' device members of that enum. On failure the error is shown and 0 is returned.
    ''' </summary>
    Private Function GetNewFMIndex(pintTyp As Integer) As Long
        Try
            Return PlanBZPData.GetNewFMIndex(CType(pintTyp, ResourceTyp))
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Highest KO_Index in the crew grid plus one; with no crews the result is 1, and with indices
    ''' 4, 9 and 7 it is 10. If the loop throws, the error is shown and the function returns the
    ''' default 0.
    ''' </summary>
    Private Function GetNewKOIndex() As Long
        Try
            Dim lintMax As Long = 0
            For Each ckolonne As DataObjectKolonne In radgrdKolonne.ItemsSource
                If ckolonne.KO_Index > lintMax Then lintMax = ckolonne.KO_Index
            Next
            Return lintMax + 1
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' The maximum starts at 1009, so new standard projects always get an index of 1010 or higher.
    ''' With existing indices 3 and 1012 the result is 1013; with only indices below 1010 it is
    ''' 1010. A failure returns the default 0.
    ''' </summary>
    Private Function GetNewStdPrjIndex() As Integer
        Try
            Dim intMax As Integer = 1009
            For Each cPrjStd As DataObjectProjektStandard In radgrdProjektStandard.ItemsSource
                If cPrjStd.StdPrjIndex > intMax Then intMax = cPrjStd.StdPrjIndex
            Next
            Return intMax + 1
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Finds the lowest positive number not yet used as a personnel number and returns it
    ''' zero-padded to four digits. Numbers that do not parse as integers are ignored, and "12" and
    ''' "0012" both count as 12.
    ''' </summary>
    Private Function GetNewPersonalNummer() As String
        Try
            Dim lintValueList As New List(Of Integer)
            For Each cMitarbeiter As DataObjectMitarbeiter In radgrdMitarbeiter.ItemsSource
                Dim lintNow As Integer
                If Integer.TryParse(cMitarbeiter.Nummer, lintNow) Then
                    lintValueList.Add(lintNow)
                End If
            Next

            Dim lintValue As Integer = 1
            ' Counts up from 1 until a value is missing from the list. For example, numbers
            ' "0001", "0002" and "0004" give 1, 2 and 4, so the loop stops at 3.
            Do Until lintValueList.IndexOf(lintValue) < 0
                lintValue = lintValue + 1
            Loop
            ' PadLeft only fills up to four characters: 3 becomes "0003", while 12345 stays
            ' "12345".
            Return lintValue.ToString.PadLeft(4, "0"c)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' RecordNr for a new wage type: the highest RecordNr in the wage-type grid plus one, or 1 for
    ''' an empty grid.
    ''' </summary>
    Private Function GetNewRecordNr() As Integer
        Try
            Dim lintMax As Integer = 0
            For Each cLohnart As DataObjectLohnart In radgrdLohnArt.ItemsSource
                If cLohnart.RecordNr > lintMax Then lintMax = cLohnart.RecordNr
            Next
            Return lintMax + 1
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Same lowest-free-number search as GetNewPersonalNummer, applied to wage-type numbers. With
    ''' "0001" and "0003" in use the result is "0002".
    ''' </summary>
    Private Function GetNewLohnartNummer() As String
        Try
            Dim lintValueList As New List(Of Integer)
            For Each cLohnart As DataObjectLohnart In radgrdLohnArt.ItemsSource
                Dim lintNow As Integer
                If Integer.TryParse(cLohnart.Nummer, lintNow) Then
                    lintValueList.Add(lintNow)
                End If
            Next

            Dim lintValue As Integer = 1
            Do Until lintValueList.IndexOf(lintValue) < 0
                lintValue = lintValue + 1
            Loop
            Return lintValue.ToString.PadLeft(4, "0"c)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Loads five of the six lists and binds them to their grids. Crews are left out; they are
    ''' loaded by radtivitmKolonne_TileStateChanged when their tile is maximized. The empty string
    ''' passed for standard projects is handed on unchanged.
    ''' </summary>
    Private Sub GetDataStammdaten()
        Try
            _StammMitarbeiter = PlanData.ProjektData.GetDataMitarbeiter(False, False)
            radgrdMitarbeiter.ItemsSource = _StammMitarbeiter

            _StammFahrzeuge = PlanData.ProjektData.GetDataFahrzeugeMaschinen(True, False)
            radgrdFahrzeug.ItemsSource = _StammFahrzeuge

            _StammMaschinen = PlanData.ProjektData.GetDataFahrzeugeMaschinen(False, False)
            radgrdMaschine.ItemsSource = _StammMaschinen

            _StammLohnarten = PlanData.ProjektData.GetDataLohnarten()
            radgrdLohnArt.ItemsSource = _StammLohnarten

            _StammProjekteStandard = PlanData.ProjektData.GetDataProjektAuswahlStandard("")
            radgrdProjektStandard.ItemsSource = _StammProjekteStandard

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The summary panels link to their tiles: maximizing a tile switches its fluid content to
    ''' Large through the tile-state handler. Two further links open the sequence dialog and the
    ''' standard-project/wage-type dialog.
    ''' </summary>
    Private Sub Event_Hyperlink_Click(sender As Object, e As RoutedEventArgs) _
        Handles hypMitarbeiterOpen.Click, hypFahrzeugOpen.Click, hypLohnartOpen.Click, hypKolonneOpen.Click, hypProjektStandardOpen.Click, hypMaschineOpen.Click,
        hypStdProjektLohnart.Click, hypReihenfolge.Click
        Try
            Select Case True
                Case (sender Is hypMitarbeiterOpen)
                    radtivitmMitarbeiter.TileState = TileViewItemState.Maximized
                Case (sender Is hypFahrzeugOpen)
                    radtivitmFahrzeug.TileState = TileViewItemState.Maximized
                Case (sender Is hypMaschineOpen)
                    radtivitmMaschine.TileState = TileViewItemState.Maximized
                Case (sender Is hypLohnartOpen)
                    radtivitmLohnart.TileState = TileViewItemState.Maximized
                Case (sender Is hypKolonneOpen)
                    radtivitmKolonne.TileState = TileViewItemState.Maximized
                Case (sender Is hypProjektStandardOpen)
                    radtivitmProjektStandard.TileState = TileViewItemState.Maximized
                Case (sender Is hypReihenfolge)
                    SetReihenfolge()
                Case (sender Is hypStdProjektLohnart)
                    ' Opened modally. Nothing in this window is reloaded after the dialog closes.
                    Dim objLOhnart As New StdProjektLohnart
                    objLOhnart.ShowDialog()
            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The shared wage-type list is refreshed before the modal sequence dialog opens. Afterwards
    ''' the wage types are read again, and the grid and AppSettings.Lohnarten are both pointed at
    ''' that same new collection.
    ''' </summary>
    Private Sub SetReihenfolge()
        Try
            AppSettings.Lohnarten = PlanData.ProjektData.GetDataLohnarten()
            Dim myReihenfolge As New Reihenfolge
            myReihenfolge.ShowDialog()
            _StammLohnarten = PlanData.ProjektData.GetDataLohnarten()
            radgrdLohnArt.ItemsSource = _StammLohnarten
            AppSettings.Lohnarten = _StammLohnarten

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Lets only the main-row digit keys 0 to 9 and Tab through to the text box. Every other key,
    ''' including numeric-keypad digits, Backspace, Delete and the arrow keys, is marked handled and
    ''' so never reaches the box.
    ''' </summary>
    Private Sub Event_txtNr_KeyDown(sender As Object, e As Input.KeyEventArgs)
        If Not TypeOf sender Is TextBox Then Exit Sub
        Select Case e.Key
            Case Input.Key.D0, Input.Key.D1, Input.Key.D2, Input.Key.D3, Input.Key.D4, Input.Key.D5, Input.Key.D6, Input.Key.D7, Input.Key.D8,
                 Input.Key.D9, Input.Key.Tab
                e.Handled = False
            Case Else
                e.Handled = True
        End Select

    End Sub

    ''' <summary>
    ''' Collapses every open details row in the employee grid. Unless called only to close details,
    ''' it then shows the notice that employees are edited elsewhere; it never opens employee
    ''' details itself.
    ''' </summary>
    Public Sub SelectRowAndOpenDetailsMitarbeiter(Optional pbolCloseVisibleDetails As Boolean = False)
        Try
            If radgrdMitarbeiter.Items.Count = 0 Then Exit Sub

            For intRow As Integer = 0 To radgrdMitarbeiter.Items.Count - 1
                Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = TryCast(radgrdMitarbeiter.ItemContainerGenerator.ContainerFromIndex(intRow), Telerik.Windows.Controls.GridView.GridViewRow)
                If IsNothing(currentRow) = False Then
                    ' DetailsVisibility is read as a nullable Byte. Visibility.Visible is 0, so
                    ' the comparison is True only for an open details row. A row whose value is
                    ' Nothing gives Nothing, which If treats as False, so that row counts as
                    ' closed.
                    Dim lintDV As Byte? = currentRow.DetailsVisibility
                    Dim lblnDV As Boolean? = lintDV = 0
                    If lblnDV Then currentRow.DetailsVisibility = Visibility.Collapsed
                End If
            Next
            If Not pbolCloseVisibleDetails Then
                MessageBox.Show("Die Bearbeitung der Mitarbeiter muß in VelveLor erfolgen.", "Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Closes all open row details in the given grid and then, unless pbolCloseVisibleDetails is
    ''' True, opens the details of the selected row. The OK/Cancel handlers call it with True just
    ''' to close the editor. Edit, insert and double-click paths call it without the flag to open
    ''' it.
    ''' </summary>
    Public Sub SelectRowAndOpenDetails(pradgrd As Telerik.Windows.Controls.RadGridView, Optional pbolCloseVisibleDetails As Boolean = False)
        Try
            If pradgrd.Items.Count = 0 Then Exit Sub
            ' Only rows with a generated container are visited. Rows the grid has not generated
            ' give Nothing from ContainerFromIndex and are skipped.
            For intRow As Integer = 0 To pradgrd.Items.Count - 1
                Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = TryCast(pradgrd.ItemContainerGenerator.ContainerFromIndex(intRow), Telerik.Windows.Controls.GridView.GridViewRow)
                If IsNothing(currentRow) = False Then
                    Dim lintDV As Byte? = currentRow.DetailsVisibility
                    Dim lblnDV As Boolean? = lintDV = 0
                    If lblnDV Then currentRow.DetailsVisibility = Visibility.Collapsed
                End If
            Next

            If Not pbolCloseVisibleDetails Then
                ' ContainerFromItem returns Nothing when the selected row has no generated
                ' container. In that case no details open and no message is shown, which is why
                ' the insert routines scroll to the new row and call UpdateLayout first.
                Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = _
                TryCast(pradgrd.ItemContainerGenerator.ContainerFromItem(pradgrd.SelectedItem), Telerik.Windows.Controls.GridView.GridViewRow)
                If Not IsNothing(currentRow) Then
                    Select Case True
                        ' Fixed standard projects cannot be changed, so their details stay closed.
                        Case (pradgrd Is radgrdProjektStandard)
                            Dim pobjPrjStd As DataObjectProjektStandard = CType(radgrdProjektStandard.SelectedItem, DataObjectProjektStandard)
                            If pobjPrjStd.Fix Then
                                MessageBox.Show("Standardprojekt: " & pobjPrjStd.Bezeichnung & " ist ein fest definiertes Projekt und kann nicht verändert werden.", "Standardprojekte...", MessageBoxButton.OK, MessageBoxImage.Information)
                                Exit Sub
                            End If
                        ' For wage types the details are never opened; the notice that wage types
                        ' are edited elsewhere is shown instead.
                        Case (pradgrd Is radgrdLohnArt)
                            MessageBox.Show("Die Bearbeitung der Lohnarten muß in VelveLor erfolgen.", "Lohnarten-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit Sub
                    End Select
                    currentRow.DetailsVisibility = Visibility.Visible
                    currentRow.BringIntoView()
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether the employee's number, read as an integer, is free among all other
    ''' employees. Matching is numeric, so "0012" collides with "12", and the employee's own entry
    ''' is skipped by comparing RecordNr. A number that does not parse is treated as unique. An
    ''' exception shows the error and returns the default False.
    ''' </summary>
    Private Function IsNummerUnique(pMitarbeiter As DataObjectMitarbeiter) As Boolean
        Try
            Dim lintNow As Integer = 0
            If Integer.TryParse(pMitarbeiter.Nummer, lintNow) Then
                For Each cMitarbeiter As DataObjectMitarbeiter In _StammMitarbeiter
                    Dim lintMit As Integer = 0
                    If Integer.TryParse(cMitarbeiter.Nummer, lintMit) Then
                        If lintNow = lintMit Then
                            If pMitarbeiter.RecordNr <> cMitarbeiter.RecordNr Then
                                Return False
                            End If
                        End If
                    End If
                Next
            End If
            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' OK validates the entry and then updates or inserts it depending on _Modus. Cancel removes
    ''' the row when it was a new, unsaved insert, and after an edit reloads the list from the
    ''' store, so the unsaved changes are dropped. Both end by closing the details and
    ''' refreshing the summary and grid. The button is told apart by its x:Name from the details
    ''' template, so renaming it there breaks this.
    ''' </summary>
    Private Sub Event_radbtnStammFahrzeugOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If IsNothing(radgrdFahrzeug.SelectedItem) Then Exit Sub
            Dim lFahrzeug As DataObjectFahrzeugMaschine = CType(radgrdFahrzeug.SelectedItem, DataObjectFahrzeugMaschine)
            If CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammFahrzeugOK" Then
                ' Validation code 2 is the vehicle case in CheckInputStammdaten's 1 to 6 scheme,
                ' one higher than the vehicle tile index used by SetStatistik.
                If Not CheckInputStammdaten(2, lFahrzeug) Then
                    Exit Sub
                End If
                If _Modus = ModusTyp.Edit Then
                    PlanData.ProjektData.UpateFahrzeugMaschine(lFahrzeug)
                ElseIf _Modus = ModusTyp.Insert Then
                    PlanData.ProjektData.InsertFahrzeugMaschine(lFahrzeug)
                End If
            ElseIf CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammFahrzeugCancel" Then
                If _Modus = ModusTyp.Insert Then
                    _StammFahrzeuge.Remove(lFahrzeug)
                ElseIf _Modus = ModusTyp.Edit Then
                    ' The details are closed before the list is reloaded because the reload
                    ' replaces every row object. The fresh list is then bound to the grid,
                    ' dropping any values edited in memory.
                    SelectRowAndOpenDetails(radgrdFahrzeug, True)
                    _StammFahrzeuge = PlanData.ProjektData.GetDataFahrzeugeMaschinen(True, False)
                    radgrdFahrzeug.ItemsSource = _StammFahrzeuge
                End If
            End If
            SelectRowAndOpenDetails(radgrdFahrzeug, True)
            SetStatistik(1)
            radgrdFahrzeug.Rebind()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' OK validates with code 5, the crew case, then updates or inserts by _Modus. Cancel only
    ''' removes an unsaved new crew. Both paths end by closing the details, refreshing the crew
    ''' summary and rebinding.
    ''' </summary>
    Private Sub Event_radbtnStammKolonneOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If IsNothing(radgrdKolonne.SelectedItem) Then Exit Sub
            Dim lobjKolonne As DataObjectKolonne = CType(radgrdKolonne.SelectedItem, DataObjectKolonne)
            If CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammKolonneOK" Then
                If Not CheckInputStammdaten(5, lobjKolonne) Then
                    Exit Sub
                End If
                If _Modus = ModusTyp.Edit Then
                    PlanData.ProjektData.UpateKolonne(lobjKolonne)
                ElseIf _Modus = ModusTyp.Insert Then
                    PlanData.ProjektData.InsertKolonne(lobjKolonne)
                End If
            ElseIf CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammKolonneCancel" Then
                If _Modus = ModusTyp.Insert Then
                    _StammKolonnen.Remove(lobjKolonne)
                End If
            End If
            SelectRowAndOpenDetails(radgrdKolonne, True)
            SetStatistik(4)
            radgrdKolonne.Rebind()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' OK validates with code 6, the standard-project case, then updates or inserts by _Modus.
    ''' Cancel only removes an unsaved new project. The buttons are told apart by their x:Name from
    ''' the details template.
    ''' </summary>
    Private Sub Event_radbtnStammProjektStandardOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If IsNothing(radgrdProjektStandard.SelectedItem) Then Exit Sub
            Dim lobjPrjStandard As DataObjectProjektStandard = CType(radgrdProjektStandard.SelectedItem, DataObjectProjektStandard)
            If CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammProjektStandardOK" Then
                If Not CheckInputStammdaten(6, lobjPrjStandard) Then
                    Exit Sub
                End If
                If _Modus = ModusTyp.Edit Then
                    PlanData.ProjektData.UpateProjektStandard(lobjPrjStandard)
                ElseIf _Modus = ModusTyp.Insert Then
                    PlanData.ProjektData.InsertProjektStandard(lobjPrjStandard)
                End If
            ElseIf CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammProjektStandardCancel" Then
                If _Modus = ModusTyp.Insert Then
                    _StammProjekteStandard.Remove(lobjPrjStandard)
                End If
            End If
            SelectRowAndOpenDetails(radgrdProjektStandard, True)
            SetStatistik(5)
            radgrdProjektStandard.Rebind()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Device counterpart of the vehicle OK/Cancel handler. It uses validation code 3 and the
    ''' device variant of the reload (False) when an edit is cancelled.
    ''' </summary>
    Private Sub Event_radbtnStammMaschineOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If IsNothing(radgrdMaschine.SelectedItem) Then Exit Sub
            Dim lobjMaschine As DataObjectFahrzeugMaschine = CType(radgrdMaschine.SelectedItem, DataObjectFahrzeugMaschine)
            If CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammMaschineOK" Then
                If Not CheckInputStammdaten(3, lobjMaschine) Then
                    Exit Sub
                End If
                If _Modus = ModusTyp.Edit Then
                    PlanData.ProjektData.UpateFahrzeugMaschine(lobjMaschine)
                ElseIf _Modus = ModusTyp.Insert Then
                    PlanData.ProjektData.InsertFahrzeugMaschine(lobjMaschine)
                End If
            ElseIf CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammMaschineCancel" Then
                If _Modus = ModusTyp.Insert Then
                    _StammMaschinen.Remove(lobjMaschine)
                ElseIf _Modus = ModusTyp.Edit Then
                    SelectRowAndOpenDetails(radgrdMaschine, True)
                    _StammMaschinen = PlanData.ProjektData.GetDataFahrzeugeMaschinen(False, False)
                    radgrdMaschine.ItemsSource = _StammMaschinen
                End If
            End If
            SelectRowAndOpenDetails(radgrdMaschine, True)
            SetStatistik(2)
            radgrdMaschine.Rebind()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' OK validates with code 4, the wage-type case, then updates or inserts by _Modus; Cancel
    ''' removes only an unsaved new wage type. Reaching this handler needs wage-type details to be
    ''' open.
    ''' </summary>
    Private Sub Event_radbtnStammLohnArtOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If IsNothing(radgrdLohnArt.SelectedItem) Then Exit Sub
            Dim lobjLohnart As DataObjectLohnart = CType(radgrdLohnArt.SelectedItem, DataObjectLohnart)
            If CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammLohnArtOK" Then
                If Not CheckInputStammdaten(4, lobjLohnart) Then
                    Exit Sub
                End If
                If _Modus = ModusTyp.Edit Then
                    PlanData.ProjektData.UpateLohnArt(lobjLohnart)
                ElseIf _Modus = ModusTyp.Insert Then
                    PlanData.ProjektData.InsertLohnart(lobjLohnart)
                End If
            ElseIf CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammLohnArtCancel" Then
                If _Modus = ModusTyp.Insert Then
                    _StammLohnarten.Remove(lobjLohnart)
                End If
            End If
            SelectRowAndOpenDetails(radgrdLohnArt, True)
            SetStatistik(3)
            radgrdLohnArt.Rebind()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' OK validates with code 1, the employee case, then updates or inserts by _Modus; Cancel
    ''' removes only an unsaved new employee. The generic SelectRowAndOpenDetails is called with
    ''' True, so it only closes details.
    ''' </summary>
    Private Sub Event_radbtnStammMitarbeiterOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If IsNothing(radgrdMitarbeiter.SelectedItem) Then Exit Sub
            Dim lMitarbeiter As DataObjectMitarbeiter = CType(radgrdMitarbeiter.SelectedItem, DataObjectMitarbeiter)
            If CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammMitarbeiterOK" Then
                If Not CheckInputStammdaten(1, lMitarbeiter) Then
                    Exit Sub
                End If
                If _Modus = ModusTyp.Edit Then
                    PlanData.ProjektData.UpdateMitarbeiter(lMitarbeiter)
                ElseIf _Modus = ModusTyp.Insert Then
                    PlanData.ProjektData.InsertMitarbeiter(lMitarbeiter)
                End If
            ElseIf CType(sender, Telerik.Windows.Controls.RadButton).Name = "radbtnStammMitarbeiterCancel" Then
                If _Modus = ModusTyp.Insert Then
                    _StammMitarbeiter.Remove(lMitarbeiter)
                End If
            End If
            SelectRowAndOpenDetails(radgrdMitarbeiter, True)
            SetStatistik()
            radgrdMitarbeiter.Rebind()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Validates one row before saving, with pintBereich in the 1 to 6 scheme and pSource the row
    ''' object. The first failed rule shows a message and returns False, which stops the OK handler
    ''' before any store call. If anything throws, the error is shown and the function returns the
    ''' default False.
    ''' </summary>
    Private Function CheckInputStammdaten(pintBereich As Integer, pSource As Object) As Boolean
        Try
            Select Case pintBereich
                Case 1
                    Dim objMitarbeiter As DataObjectMitarbeiter = CType(pSource, DataObjectMitarbeiter)
                    If String.IsNullOrEmpty(objMitarbeiter.Nummer) Then
                        MessageBox.Show("Bitte geben Sie die Nummer ein.", "Prüfe Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    ' The message marks 9999 as reserved, so it is refused as an employee number
                    ' even though it is otherwise valid.
                    If objMitarbeiter.Nummer = "9999" Then
                        MessageBox.Show("Die Mitarbeiternummer: 9999 ist ungültig (reserviert für Vorplanung).", "Prüfe Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    If String.IsNullOrEmpty(objMitarbeiter.Name1) Then
                        MessageBox.Show("Bitte geben Sie den Namen ein.", "Prüfe Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    ' Both dates must be present before they are compared; an open exit date never
                    ' fails this check.
                    If Not IsNothing(objMitarbeiter.DatumEintritt) AndAlso Not IsNothing(objMitarbeiter.DatumAustritt) Then
                        If objMitarbeiter.DatumEintritt > objMitarbeiter.DatumAustritt Then
                            MessageBox.Show("Austrittsdatum liegt vor dem Eintrittsdatum.", "Prüfe Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Return False
                        End If
                    End If
                    If Not IsNothing(objMitarbeiter.DatumEintritt) AndAlso Not IsNothing(objMitarbeiter.Geburtstag) Then
                        ' A birthday after the entry date is rejected and also cleared on the
                        ' object, so the user sees an empty birthday field after the message.
                        If objMitarbeiter.Geburtstag > objMitarbeiter.DatumEintritt Then
                            MessageBox.Show("Geburtsdatum liegt nach dem Eintrittsdatum.", "Prüfe Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                            objMitarbeiter.Geburtstag = Nothing
                            Return False
                        End If
                    End If
                    ' Duplicates are counted across the whole grid list, which includes the row
                    ' being saved. So "more than one" means a clash: two rows with number "0005"
                    ' give a count of 2 and are refused.
                    Dim lstMitarbeiter As List(Of DataObjectMitarbeiter) = CType(radgrdMitarbeiter.ItemsSource, List(Of DataObjectMitarbeiter))
                    Dim lstCheck As List(Of DataObjectMitarbeiter) = lstMitarbeiter.FindAll(Function(fc) fc.Nummer = objMitarbeiter.Nummer)
                    If lstCheck.Count > 1 Then
                        MessageBox.Show("Die Mitarbeiternummer: " & objMitarbeiter.Nummer & " ist nicht eindeutig.", "Prüfe Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                Case 2
                    Dim objFahrzeug As DataObjectFahrzeugMaschine = CType(pSource, DataObjectFahrzeugMaschine)
                    If String.IsNullOrEmpty(objFahrzeug.Bezeichnung) Then
                        MessageBox.Show("Bitte geben Sie die Bezeichnung ein.", "Prüfe Fahrzeug-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    Dim lstFahrzeuge As List(Of DataObjectFahrzeugMaschine) = CType(radgrdFahrzeug.ItemsSource, List(Of DataObjectFahrzeugMaschine))
                    Dim lstCheck As List(Of DataObjectFahrzeugMaschine) = lstFahrzeuge.FindAll(Function(fc) fc.Bezeichnung = objFahrzeug.Bezeichnung)
                    If lstCheck.Count > 1 Then
                        MessageBox.Show("Die Fahrzeugbezeichnung: " & objFahrzeug.Bezeichnung & " ist nicht eindeutig.", "Prüfe Fahrzeug-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                Case 3
                    Dim objMaschine As DataObjectFahrzeugMaschine = CType(pSource, DataObjectFahrzeugMaschine)
                    If String.IsNullOrEmpty(objMaschine.Bezeichnung) Then
                        MessageBox.Show("Bitte geben Sie die Bezeichnung ein.", "Prüfe Geräte-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    Dim lstMaschinen As List(Of DataObjectFahrzeugMaschine) = CType(radgrdMaschine.ItemsSource, List(Of DataObjectFahrzeugMaschine))
                    Dim lstCheck As List(Of DataObjectFahrzeugMaschine) = lstMaschinen.FindAll(Function(fc) fc.Bezeichnung = objMaschine.Bezeichnung)
                    If lstCheck.Count > 1 Then
                        MessageBox.Show("Die Gerätebezeichnung: " & objMaschine.Bezeichnung & " ist nicht eindeutig.", "Prüfe Geräte-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                Case 4
                    Dim objLohnart As DataObjectLohnart = CType(pSource, DataObjectLohnart)
                    If String.IsNullOrEmpty(objLohnart.Nummer) Then
                        MessageBox.Show("Bitte geben Sie die Nummer ein.", "Prüfe Lohnart-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    If String.IsNullOrEmpty(objLohnart.Bezeichnung) Then
                        MessageBox.Show("Bitte geben Sie die Bezeichnung ein.", "Prüfe Lohnart-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    ' The wage-type grid is bound to an ObservableCollection, so the matches are
                    ' gathered with Where into a new collection. The rule is the same: more than
                    ' one row with the number means a duplicate.
                    Dim lstLohnarten As ObjectModel.ObservableCollection(Of DataObjectLohnart) = CType(radgrdLohnArt.ItemsSource, ObjectModel.ObservableCollection(Of DataObjectLohnart))
                    Dim lstCheck As _
                        ObjectModel.ObservableCollection(Of DataObjectLohnart) = _
                        New ObjectModel.ObservableCollection(Of DataObjectLohnart)(lstLohnarten.Where(Function(fc) fc.Nummer = objLohnart.Nummer))
                    If lstCheck.Count > 1 Then
                        MessageBox.Show("Die Lohnarten-Nr: " & objLohnart.Nummer & " ist nicht eindeutig.", "Prüfe Lohnart-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                Case 5
                    Dim objKolonne As DataObjectKolonne = CType(pSource, DataObjectKolonne)
                    If String.IsNullOrEmpty(objKolonne.Kurzbezeichnung) Then
                        MessageBox.Show("Bitte geben Sie die Kurzbezeichnung ein.", "Prüfe Kolonne-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    If String.IsNullOrEmpty(objKolonne.Bezeichnung) Then
                        MessageBox.Show("Bitte geben Sie die Bezeichnung ein.", "Prüfe Kolonne-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    ' For crews only the long name has to be unique; the short name is required
                    ' but may repeat.
                    Dim lstKolonnen As List(Of DataObjectKolonne) = CType(radgrdKolonne.ItemsSource, List(Of DataObjectKolonne))
                    Dim lstCheck As List(Of DataObjectKolonne) = lstKolonnen.FindAll(Function(fc) fc.Bezeichnung = objKolonne.Bezeichnung)
                    If lstCheck.Count > 1 Then
                        MessageBox.Show("Die Kolonnenbezeichnung: " & objKolonne.Bezeichnung & " ist nicht eindeutig.", "Prüfe Kolonne-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If

                Case 6
                    Dim objPrjStandard As DataObjectProjektStandard = CType(pSource, DataObjectProjektStandard)
                    If String.IsNullOrEmpty(objPrjStandard.KurzBezeichnung) Then
                        MessageBox.Show("Bitte geben Sie die Kurzbezeichnung ein.", "Prüfe Standardprojekt-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    ' The short name "P" is reserved, and the check trims and upper-cases first,
                    ' so " p " is refused as well. The later duplicate check on short names
                    ' compares the text exactly as entered.
                    If objPrjStandard.KurzBezeichnung.Trim.ToUpper = "P" Then
                        MessageBox.Show("Kurzbezeichnung: '" & objPrjStandard.KurzBezeichnung & "' ist reserviert. " & vbNewLine & "Bitte ändern Sie den Text.", "Prüfe Standardprojekt-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    If String.IsNullOrEmpty(objPrjStandard.Bezeichnung) Then
                        MessageBox.Show("Bitte geben Sie die Bezeichnung ein.", "Prüfe Standardprojekt-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    Dim lstProjekte As List(Of DataObjectProjektStandard) = CType(radgrdProjektStandard.ItemsSource, List(Of DataObjectProjektStandard))
                    Dim lstCheck As List(Of DataObjectProjektStandard) = lstProjekte.FindAll(Function(fc) fc.Bezeichnung = objPrjStandard.Bezeichnung)
                    If lstCheck.Count > 1 Then
                        MessageBox.Show("Die Bezeichnung: " & objPrjStandard.Bezeichnung & " ist nicht eindeutig.", "Prüfe Standardprojekte-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
                    ' Standard projects need unique names and unique short names. Two projects
                    ' both left at "???" therefore block each other on OK.
                    Dim lstCheck2 As List(Of DataObjectProjektStandard) = lstProjekte.FindAll(Function(fc) fc.KurzBezeichnung = objPrjStandard.KurzBezeichnung)
                    If lstCheck2.Count > 1 Then
                        MessageBox.Show("Die Kurzbezeichnung: " & objPrjStandard.KurzBezeichnung & " ist nicht eindeutig.", "Prüfe Standardprojekte-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return False
                    End If
            End Select
            ' Reached only when every rule for the chosen area passed. An unknown pintBereich
            ' matches no case and also ends here with True.
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Context-menu edit for standard projects. It sets Edit mode so that OK updates, then opens
    ''' the selected row's details; fixed projects are refused inside SelectRowAndOpenDetails.
    ''' </summary>
    Private Sub Event_radmnuProjektStandardEdit_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdProjektStandard.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdProjektStandard)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Event_radmnuKolonneEdit_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdKolonne.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdKolonne)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuFahrzeugEdit_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdFahrzeug.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdFahrzeug)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMaschineEdit_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMaschine.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdMaschine)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' For wage types, opening details only shows the notice from SelectRowAndOpenDetails.
    ''' </summary>
    Private Sub Event_radmnuLohnArtEdit_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdLohnArt.SelectedItem) Then
                SelectRowAndOpenDetails(radgrdLohnArt)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Employee edit from the context menu leads only to the notice shown by
    ''' SelectRowAndOpenDetailsMitarbeiter.
    ''' </summary>
    Private Sub Event_radmnuMitarbeiterEdit_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                SelectRowAndOpenDetailsMitarbeiter()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The context-menu delete entries check for a selection and then call the same delete routines
    ''' as the toolbar, which check the selection again and ask for confirmation.
    ''' </summary>
    Private Sub Event_radmnuKolonneDelete_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdKolonne.SelectedItem) Then
                KolonneDelete()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuProjektStandardDelete_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdProjektStandard.SelectedItem) Then
                ProjektStandardDelete()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuFahrzeugDelete_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdFahrzeug.SelectedItem) Then
                FahrzeugDelete()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMaschineDelete_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMaschine.SelectedItem) Then
                MaschineDelete()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuLohnartDelete_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdLohnArt.SelectedItem) Then
                LohnArtDelete()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMitarbeiterDelete_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                MitarbeiterDelete()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The context-menu add entries set Insert mode themselves, as the toolbar insert button does,
    ''' so the placeholder row is inserted rather than updated on OK.
    ''' </summary>
    Private Sub Event_radmnuKolonneAdd_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            KolonneInsert()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuProjektStandardAdd_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            ProjektStandardInsert()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuFahrzeugAdd_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            FahrzeugMaschineInsert(1)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMaschineAdd_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            FahrzeugMaschineInsert(2)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuLohnartAdd_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            LohnArtInsert()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMitarbeiterAdd_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            MitarbeiterInsert()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' A double-click on a row whose details are already open is ignored. Clicks inside the open
    ''' editor therefore do not reopen it or switch _Modus to Edit, which would turn the OK of a
    ''' pending insert into an update. When no row container exists for the selection, nothing
    ''' happens.
    ''' </summary>
    Private Sub Event_radgrdMitarbeiter_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) _
        Handles radgrdMitarbeiter.MouseDoubleClick
        Try
            If IsNothing(Me.radgrdMitarbeiter.ItemContainerGenerator.ContainerFromItem(Me.radgrdMitarbeiter.SelectedItem)) Then Exit Sub
            Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = _
                TryCast(Me.radgrdMitarbeiter.ItemContainerGenerator.ContainerFromItem(Me.radgrdMitarbeiter.SelectedItem), Telerik.Windows.Controls.GridView.GridViewRow)
            Dim lintDV As Byte? = currentRow.DetailsVisibility
            Dim lblnDV As Boolean? = lintDV = 0
            If lblnDV Then
                Exit Sub
            Else
                If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                    _Modus = ModusTyp.Edit
                    SelectRowAndOpenDetailsMitarbeiter()
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Same open-details guard as the employee grid. A double-click on a row with closed details
    ''' sets Edit mode and opens its details.
    ''' </summary>
    Private Sub Event_radgrdFahrzeug_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) _
        Handles radgrdFahrzeug.MouseDoubleClick
        Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = _
        TryCast(Me.radgrdFahrzeug.ItemContainerGenerator.ContainerFromItem(Me.radgrdFahrzeug.SelectedItem), Telerik.Windows.Controls.GridView.GridViewRow)
        If IsNothing(currentRow) Then Exit Sub
        Dim lintDV As Byte? = currentRow.DetailsVisibility
        Dim lblnDV As Boolean? = lintDV = 0
        If lblnDV Then
            Exit Sub
        Else
            If Not IsNothing(radgrdFahrzeug.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdFahrzeug)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Device grid variant of the double-click guard: no container or open details means nothing
    ''' happens, otherwise Edit mode and the details open.
    ''' </summary>
    Private Sub Event_radgrdMaschine_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) _
        Handles radgrdMaschine.MouseDoubleClick
        Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = _
        TryCast(Me.radgrdMaschine.ItemContainerGenerator.ContainerFromItem(Me.radgrdMaschine.SelectedItem), Telerik.Windows.Controls.GridView.GridViewRow)
        If IsNothing(currentRow) Then Exit Sub
        Dim lintDV As Byte? = currentRow.DetailsVisibility
        Dim lblnDV As Boolean? = lintDV = 0
        If lblnDV Then
            Exit Sub
        Else
            If Not IsNothing(radgrdMaschine.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdMaschine)
            End If
        End If
    End Sub

    Private Sub radgrdLohnArt_ManipulationInertiaStarting(sender As Object, e As Input.ManipulationInertiaStartingEventArgs) Handles radgrdLohnArt.ManipulationInertiaStarting

    End Sub

    ''' <summary>
    ''' Wage-type variant. After setting Edit mode, opening the details only shows the notice that
    ''' wage types are edited elsewhere.
    ''' </summary>
    Private Sub Event_radgrdLohnArt_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) _
        Handles radgrdLohnArt.MouseDoubleClick
        Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = _
        TryCast(Me.radgrdLohnArt.ItemContainerGenerator.ContainerFromItem(Me.radgrdLohnArt.SelectedItem), Telerik.Windows.Controls.GridView.GridViewRow)
        If IsNothing(currentRow) Then Exit Sub
        Dim lintDV As Byte? = currentRow.DetailsVisibility
        Dim lblnDV As Boolean? = lintDV = 0
        If lblnDV Then
            Exit Sub
        Else
            If Not IsNothing(radgrdLohnArt.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdLohnArt)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Crew variant of the double-click guard. It ignores clicks on an open row and otherwise opens
    ''' the details in Edit mode.
    ''' </summary>
    Private Sub Event_radgrdKolonne_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) _
        Handles radgrdKolonne.MouseDoubleClick
        Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = _
        TryCast(Me.radgrdKolonne.ItemContainerGenerator.ContainerFromItem(Me.radgrdKolonne.SelectedItem), Telerik.Windows.Controls.GridView.GridViewRow)
        If IsNothing(currentRow) Then Exit Sub
        Dim lintDV As Byte? = currentRow.DetailsVisibility
        Dim lblnDV As Boolean? = lintDV = 0
        If lblnDV Then
            Exit Sub
        Else
            If Not IsNothing(radgrdKolonne.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdKolonne)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Standard-project variant of the double-click guard. Fixed projects are refused by
    ''' SelectRowAndOpenDetails after Edit mode is set.
    ''' </summary>
    Private Sub Event_radgrdProjektStandard_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) _
        Handles radgrdProjektStandard.MouseDoubleClick
        Dim currentRow As Telerik.Windows.Controls.GridView.GridViewRow = _
        TryCast(Me.radgrdProjektStandard.ItemContainerGenerator.ContainerFromItem(Me.radgrdProjektStandard.SelectedItem), Telerik.Windows.Controls.GridView.GridViewRow)
        If IsNothing(currentRow) Then Exit Sub
        Dim lintDV As Byte? = currentRow.DetailsVisibility
        Dim lblnDV As Boolean? = lintDV = 0
        If lblnDV Then
            Exit Sub
        Else
            If Not IsNothing(radgrdProjektStandard.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdProjektStandard)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The members grid inside a crew's details is bound to the Mitarbeiter list of the crew
    ''' currently selected in the outer grid. This relies on the selected crew being the one whose
    ''' details are loading; with no selection the DirectCast result is Nothing and the error is
    ''' shown.
    ''' </summary>
    Private Sub Event_radgrdKolonneMitarbeiter_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is Telerik.Windows.Controls.RadGridView Then
                CType(sender, Telerik.Windows.Controls.RadGridView).ItemsSource = DirectCast(Me.radgrdKolonne.SelectedItem, DataObjectKolonne).Mitarbeiter
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Each time the crew tile becomes maximized, the crews are read again from the store and
    ''' rebound. This replaces _StammKolonnen, so unsaved in-memory crew rows do not survive the
    ''' tile being minimized and maximized again.
    ''' </summary>
    Private Sub radtivitmKolonne_TileStateChanged(sender As Object, e As RadRoutedEventArgs) Handles radtivitmKolonne.TileStateChanged
        If CType(sender, Telerik.Windows.Controls.RadTileViewItem).TileState = TileViewItemState.Maximized Then
            _StammKolonnen = PlanData.ProjektData.GetDataKolonnen(False)
            radgrdKolonne.ItemsSource = _StammKolonnen
        End If
    End Sub

    Private Sub Event_radgrdKolonne_LoadingRowDetails(sender As Object, e As Telerik.Windows.Controls.GridView.GridViewRowDetailsEventArgs)

    End Sub

    ''' <summary>
    ''' Fills the picture in employee details from the selected employee's Bildpfad. The built-in
    ''' worker image is used when the path is Nothing, blank after trimming, or names a file that
    ''' does not exist. With no selected employee the image is left as it is.
    ''' </summary>
    Private Sub Event_radgrdMitarbeiter_LoadingRowDetails(sender As Object, e As Telerik.Windows.Controls.GridView.GridViewRowDetailsEventArgs)

        Try
            Dim detailsElement As FrameworkElement = e.DetailsElement
            Dim myImage As System.Windows.Controls.Image = CType(detailsElement.FindName("imgPassbild"), System.Windows.Controls.Image)
            If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                If Not IsNothing(DirectCast(radgrdMitarbeiter.SelectedItem, DataObjectMitarbeiter).Bildpfad) Then
                    Dim myImageSource As String = DirectCast(radgrdMitarbeiter.SelectedItem, DataObjectMitarbeiter).Bildpfad.Trim
                    If myImageSource = String.Empty Then
                        myImage.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("/WinPlaner;component/Graphics/worker_64.png", UriKind.Relative))
                    Else
                        If IO.File.Exists(myImageSource) Then
                            myImage.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(myImageSource, UriKind.Absolute))
                        Else
                            myImage.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("/WinPlaner;component/Graphics/worker_64.png", UriKind.Relative))
                        End If
                    End If
                Else
                    myImage.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("/WinPlaner;component/Graphics/worker_64.png", UriKind.Relative))
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Selecting all text and then focusing lets the first keystroke replace the whole field when a
    ''' details editor appears.
    ''' </summary>
    Private Sub Event_TextFieldDetail_Loaded(sender As Object, e As RoutedEventArgs)
        If Not TypeOf sender Is TextBox Then Exit Sub
        CType(sender, TextBox).SelectAll()
        CType(sender, TextBox).Focus()
    End Sub

    ''' <summary>
    ''' The combo box Tag carries the employee number. The employee is looked up by that number in
    ''' the grid's list, and the chosen status's Nummer is copied into it. Nothing is stored until
    ''' OK.
    ''' </summary>
    Private Sub Event_radcboStatusTyp_DropDownClosed(sender As Object, e As EventArgs)
        Try
            If IsNothing(CType(sender, Telerik.Windows.Controls.RadComboBox).SelectedItem) Then Exit Sub
            Dim rcbo As Telerik.Windows.Controls.RadComboBox = CType(sender, Telerik.Windows.Controls.RadComboBox)
            Dim strNummer As String = CStr(rcbo.Tag)
            Dim myMitarbeiter As DataObjectMitarbeiter = _
                DirectCast(radgrdMitarbeiter.ItemsSource,  _
                           System.Collections.Generic.List(Of DataObjectMitarbeiter)).Find(Function(fc) fc.Nummer = strNummer)
            If IsNothing(myMitarbeiter) Then Exit Sub
            Dim statTyp As CommonPlanBZP.DataObjects.DataObjectMitarbeiterStatus = CType(rcbo.SelectedItem, CommonPlanBZP.DataObjects.DataObjectMitarbeiterStatus)
            myMitarbeiter.Status = statTyp.Nummer
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Vehicles and devices share this handler. The combo box's x:Name decides which grid list to
    ''' search, and its Tag holds the row GUID. The chosen employee's number becomes the row's
    ''' driver number in memory; it reaches the store on OK.
    ''' </summary>
    Private Sub Event_radcboFahrer_DropDownClosed(sender As Object, e As EventArgs)
        Try
            If IsNothing(CType(sender, Telerik.Windows.Controls.RadComboBox).SelectedItem) Then Exit Sub
            Dim rcbo As Telerik.Windows.Controls.RadComboBox = CType(sender, Telerik.Windows.Controls.RadComboBox)
            Dim strGUID As String = CStr(rcbo.Tag)

            Dim myFahrzeug As DataObjectFahrzeugMaschine = Nothing
            If rcbo.Name = "radcboFahrzeugFahrer" Then
                myFahrzeug = _
                    DirectCast(radgrdFahrzeug.ItemsSource,  _
                               System.Collections.Generic.List(Of DataObjectFahrzeugMaschine)).Find(Function(fc) fc.GUID = strGUID)
            ElseIf rcbo.Name = "radcboGerätFahrer" Then
                myFahrzeug = _
                    DirectCast(radgrdMaschine.ItemsSource,  _
                               System.Collections.Generic.List(Of DataObjectFahrzeugMaschine)).Find(Function(fc) fc.GUID = strGUID)
            End If

            If IsNothing(myFahrzeug) Then Exit Sub
            Dim myMitarbeiter As DataObjectMitarbeiter = CType(rcbo.SelectedItem, DataObjectMitarbeiter)

            myFahrzeug.FahrerNummer = myMitarbeiter.Nummer
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The text box content is replaced by PlanBZPData.RemoveSonderzeichen's result when focus
    ''' leaves, so bound values are cleaned before validation and saving.
    ''' </summary>
    Private Sub Event_CheckSonderzeichen_LostFocus(sender As Object, e As RoutedEventArgs)
        Try
            If Not TypeOf sender Is TextBox Then Exit Sub
            Dim txt As TextBox = CType(sender, TextBox)
            txt.Text = PlanBZPData.RemoveSonderzeichen(txt.Text)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The image's Tag carries the employee number used to store the picture path.
    ''' </summary>
    Private Sub Event_imgPassbild_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' Get Bildpfad
        Try
            If Not TypeOf sender Is System.Windows.Controls.Image Then Exit Sub
            Dim myImage As System.Windows.Controls.Image = CType(sender, System.Windows.Controls.Image)
            SetBildpfadMitarbeiter(myImage, CStr(myImage.Tag))
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick a JPG, PNG or BMP file. The image, the selected employee's Bildpfad and
    ''' the store entry for the given number are then updated at once, independent of the details'
    ''' OK and Cancel buttons. Cancelling the file dialog changes nothing.
    ''' </summary>
    Private Sub SetBildpfadMitarbeiter(pimgPassbild As System.Windows.Controls.Image, pstrNummer As String)
        Try
            Dim mySelDialog As New Microsoft.Win32.OpenFileDialog
            mySelDialog.Multiselect = False
            mySelDialog.Title = "Auswahl Bilddateien..."
            mySelDialog.Filter = "Bilddateien (*.jpg, *.png, *.bmp)|*.jpg;*.png;*.bmp"

            ' ShowDialog returns a nullable Boolean; Value reads its result, True only when a file
            ' was chosen.
            Dim myDlgResult As Boolean = mySelDialog.ShowDialog().Value
            If myDlgResult Then
                Dim myFile As String = mySelDialog.FileName
                pimgPassbild.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(myFile, UriKind.Absolute))
                DirectCast(radgrdMitarbeiter.SelectedItem, DataObjectMitarbeiter).Bildpfad = myFile
                PlanData.ProjektData.UpdateMitarbeiterBildPfad(myFile, pstrNummer)
            Else
                Exit Sub
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Tile State"
    Private Sub radtivStammdaten_TileSelectionChanged(sender As Object, _
                                                      e As System.Windows.Controls.SelectionChangedEventArgs) _
        Handles radtivStammdaten.TileSelectionChanged
    End Sub
#End Region
End Class
