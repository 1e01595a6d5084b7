' Provides a master-data editor window with five tiles for employees, vehicles, devices, project
' types and crews, each tile holding a grid. Only one tile is maximized at a time, and that tile
' decides which list the shared menubar buttons act on. On load the window maximizes the tile
' chosen by the constructor argument, wires the menubar handlers, loads all five lists from
' BZPData.ProjektData into private fields that are also the grids' ItemsSource, and fills the
' summary text blocks. Edit and insert entry points set _Modus and open a row's detail section;
' the OK and Cancel handlers then read _Modus to choose between update, insert, removal or reload.
' Deletions go straight to the store after confirmation, and closing the window reloads the lists
' cached in AppSettings.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports Common.VB.Dialogs
Imports DataObjects
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

#End Region ' Imports

Public Class Stammdaten

#Region "Consts"

#End Region ' Consts

#Region "Enumerations"

    ''' <summary>
    ''' Values stored in the Integer field _Modus. Its initial value 0 matches neither member, so an
    ''' OK click before any edit or insert entry point neither updates nor inserts.
    ''' </summary>
    Private Enum ModusTyp
        [Edit] = 1
        Insert = 2
    End Enum

#End Region ' Enumerations

#Region "Events (handler)"

    ''' <summary>
    ''' Keeps a tile's fluid content in step with its tile state: maximized shows the Large content,
    ''' minimized the Small one and restored the Normal one. Sources that are not tile items, and
    ''' tiles whose content is not a RadFluidContentControl, are ignored.
    ''' </summary>
    Private Sub Event_radtivStammdaten_TileStateChanged(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            Dim radtivitm As RadTileViewItem = TryCast(e.Source, RadTileViewItem)
            If Not radtivitm Is Nothing Then
                Dim cnt As RadFluidContentControl = TryCast(radtivitm.Content, RadFluidContentControl)
                If Not cnt Is Nothing Then
                    Select Case radtivitm.TileState
                        Case TileViewItemState.Maximized
                            cnt.State = FluidContentControlState.Large
                        Case TileViewItemState.Minimized
                            cnt.State = FluidContentControlState.Small
                        Case TileViewItemState.Restored
                            cnt.State = FluidContentControlState.Normal
                    End Select
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the crew list from the store each time the crew tile becomes maximized. It replaces
    ''' both the field and the grid source, so later inserts, deletes and statistics work on the
    ''' fresh list. Other state changes do nothing.
    ''' </summary>
    Private Sub radtivitmKolonne_TileStateChanged(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radtivitmKolonne.TileStateChanged
        Dim radtivitm As RadTileViewItem = CType(sender, RadTileViewItem)
        If radtivitm.TileState = TileViewItemState.Maximized Then
            _StammKolonnen = BZPData.ProjektData.GetDataKolonnen(False)
            radgrdKolonne.ItemsSource = _StammKolonnen
        End If
    End Sub

    Private Sub Event_radgrdKolonne_LoadingRowDetails(sender As Object, e As GridViewRowDetailsEventArgs)
        Try

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' After the window closes, refreshes the application-wide lists in AppSettings from the store
    ''' so other code reading AppSettings sees the edits made here. These calls pass True as the
    ''' second argument, while the editor's own loads in GetDataDataStammdaten pass False. The first
    ''' argument of GetDataFahrzeugeMaschinen again selects vehicles (True) or devices (False).
    ''' </summary>
    Private Sub Event_Stammdaten_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            AppSettings.Mitarbeiter = BZPData.ProjektData.GetDataMitarbeiter(True, True)
            AppSettings.Fahrzeuge = BZPData.ProjektData.GetDataFahrzeugeMaschinen(True, True)
            AppSettings.Maschinen = BZPData.ProjektData.GetDataFahrzeugeMaschinen(False, True)
            AppSettings.ProjektArten = BZPData.ProjektData.GetDataProjektArten()
            AppSettings.Kolonnen = BZPData.ProjektData.GetDataKolonnen(False)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Maximizes exactly one tile according to _DefaultResource (0 employees, 1 vehicles, 2
    ''' devices, 3 project types, 4 crews) and sets its content to Large; any other value leaves the
    ''' tiles as declared. The data load must come before SetStatistik, because SetStatistik reads
    ''' Count on the list fields, which stay Nothing until GetDataDataStammdaten assigns them.
    ''' </summary>
    Private Sub Event_Stammdaten_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Select Case _DefaultResource
                Case 0
                    radtivitmMitarbeiter.TileState = TileViewItemState.Maximized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmProjektart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    Dim cnt As RadFluidContentControl = TryCast(radtivitmMitarbeiter.Content, RadFluidContentControl)
                    cnt.State = FluidContentControlState.Large

                Case 1
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Maximized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmProjektart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    Dim cnt As RadFluidContentControl = TryCast(radtivitmFahrzeug.Content, RadFluidContentControl)
                    cnt.State = FluidContentControlState.Large

                Case 2
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Maximized
                    radtivitmProjektart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    Dim cnt As RadFluidContentControl = TryCast(radtivitmMaschine.Content, RadFluidContentControl)
                    cnt.State = FluidContentControlState.Large

                ' Case 4 (crews) is listed before case 3. The order has no effect because each
                ' case tests a distinct value.
                Case 4
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmProjektart.TileState = TileViewItemState.Minimized
                    radtivitmKolonne.TileState = TileViewItemState.Maximized
                    Dim cnt As RadFluidContentControl = TryCast(radtivitmKolonne.Content, RadFluidContentControl)
                    cnt.State = FluidContentControlState.Large

                Case 3
                    radtivitmMitarbeiter.TileState = TileViewItemState.Minimized
                    radtivitmFahrzeug.TileState = TileViewItemState.Minimized
                    radtivitmMaschine.TileState = TileViewItemState.Minimized
                    radtivitmProjektart.TileState = TileViewItemState.Maximized
                    radtivitmKolonne.TileState = TileViewItemState.Minimized
                    Dim cnt As RadFluidContentControl = TryCast(radtivitmProjektart.Content, RadFluidContentControl)
                    cnt.State = FluidContentControlState.Large

            End Select

            ' All five menubar controls share the same Click handlers. Those handlers find the
            ' target grid from the maximized tile, not from the sender.
            AddEventHandler()

            InitControls()

            GetDataDataStammdaten()

            ' 0 refreshes every summary section, not only the employee one.
            SetStatistik(0)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the starting enabled state of the employee context menu and of the employee menubar
    ''' buttons, and shows the info row at a fixed height of 20. Only the employee menubar is
    ''' changed here; the other four menubars keep the states they were declared with.
    ''' </summary>
    Private Sub InitControls()
        Try
            radmnuMitarbeiterEdit.IsEnabled = True
            radmnuMitarbeiterDelete.IsEnabled = False
            radmnuMitarbeiterAdd.IsEnabled = False

            txbVelvelorInfo.Visibility = Visibility.Visible
            rowVelveLorInfo.Height = New GridLength(20.0)

            With StammMenubarMitarbeiter
                .btnPositionEdit.IsEnabled = False
                .btnPositionDelete.IsEnabled = False
                .btnPositionInsert.IsEnabled = False
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the count line and the name preview of one tile or of all tiles. pintTyp 0 updates
    ''' all five sections, 1 vehicles, 2 devices, 3 project types and 4 crews; the employee section
    ''' is refreshed only by 0. Each list field must already be assigned, otherwise Count throws and
    ''' the error dialog is shown.
    ''' </summary>
    Private Sub SetStatistik(Optional pintTyp As Integer = 0)
        Try
            If pintTyp = 0 Or pintTyp = 0 Then
                If _StammMitarbeiter.Count = 0 Then
                    txbMitarbeiterInfo.Text = "keine Mitarbeiter..."
                    txbMitarbeiterList.Text = ""
                Else
                    txbMitarbeiterInfo.Text = _StammMitarbeiter.Count.ToString & " Mitarbeiter..."
                    txbMitarbeiterList.Text = ""
                    ' intCount starts at 1 and is raised after each name is appended, so the check
                    ' first passes right after the 13th name. At most 13 names are shown, followed
                    ' by "...". With exactly 13 entries the ellipsis still follows; with 12 it
                    ' does not. The other four sections use the same cap.
                    Dim intCount As Integer = 1
                    For Each item As Mitarbeiter In _StammMitarbeiter
                        txbMitarbeiterList.Text &= item.Name1 & vbCrLf
                        intCount += 1
                        If intCount > 13 Then
                            txbMitarbeiterList.Text &= "..."
                            Exit For
                        End If
                    Next
                End If
            End If

            If pintTyp = 0 Or pintTyp = 1 Then
                If _StammFahrzeuge.Count = 0 Then
                    txbFahrzeugInfo.Text = "keine Fahrzeuge..."
                    txbFahrzeugList.Text = ""
                Else
                    txbFahrzeugInfo.Text = _StammFahrzeuge.Count.ToString & " Fahrzeuge..."
                    txbFahrzeugList.Text = ""
                    Dim intCount As Integer = 1
                    For Each item As FahrzeugMaschine In _StammFahrzeuge
                        txbFahrzeugList.Text &= item.Bezeichnung & vbCrLf
                        intCount += 1
                        If intCount > 13 Then
                            txbFahrzeugList.Text &= "..."
                            Exit For
                        End If
                    Next
                End If
            End If

            If pintTyp = 0 Or pintTyp = 2 Then
                If _StammMaschinen.Count = 0 Then
                    txbMaschinenInfo.Text = "keine Geräte..."
                    txbMaschinenList.Text = ""
                Else
                    txbMaschinenInfo.Text = _StammMaschinen.Count.ToString & " Geräte..."
                    txbMaschinenList.Text = ""
                    Dim intCount As Integer = 1
                    For Each item As FahrzeugMaschine In _StammMaschinen
                        txbMaschinenList.Text &= item.Bezeichnung & vbCrLf
                        intCount += 1
                        If intCount > 13 Then
                            txbMaschinenList.Text &= "..."
                            Exit For
                        End If
                    Next
                End If
            End If

            If pintTyp = 0 Or pintTyp = 4 Then
                If _StammKolonnen.Count = 0 Then
                    txbKolonneInfo.Text = "keine Kolonnen..."
                    txbKolonneList.Text = ""
                Else
                    txbKolonneInfo.Text = _StammKolonnen.Count.ToString & " Kolonnen..."
                    txbKolonneList.Text = ""
                    Dim intCount As Integer = 1
                    For Each item As Kolonne In _StammKolonnen
                        txbKolonneList.Text &= item.Bezeichnung & vbCrLf
                        intCount += 1
                        If intCount > 13 Then
                            txbKolonneList.Text &= "..."
                            Exit For
                        End If
                    Next
                End If
            End If

            If pintTyp = 0 Or pintTyp = 3 Then
                If _StammProjektarten.Count = 0 Then
                    txbProjektArtInfo.Text = "keine Projektarten..."
                    txbProjektArtList.Text = ""
                Else
                    txbProjektArtInfo.Text = _StammProjektarten.Count.ToString & " Projektarten..."
                    txbProjektArtList.Text = ""
                    Dim intCount As Integer = 1
                    For Each item As ProjektArt In _StammProjektarten
                        txbProjektArtList.Text &= item.Bezeichnung & vbCrLf
                        intCount += 1
                        If intCount > 13 Then
                            txbProjektArtList.Text &= "..."
                            Exit For
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Connects the Edit, Delete, Insert and Exit buttons of all five menubar user controls, one
    ''' shared handler per button kind. Each handler picks its target list by checking which tile is
    ''' maximized and never inspects the sender button.
    ''' </summary>
    Private Sub AddEventHandler()
        Try
            AddHandler StammMenubarMitarbeiter.btnPositionEdit.Click, AddressOf Me.Event_btnPositionEdit_Click
            AddHandler StammMenubarFahrzeug.btnPositionEdit.Click, AddressOf Me.Event_btnPositionEdit_Click
            AddHandler StammMenubarMaschine.btnPositionEdit.Click, AddressOf Me.Event_btnPositionEdit_Click
            AddHandler StammMenubarProjektArt.btnPositionEdit.Click, AddressOf Me.Event_btnPositionEdit_Click
            AddHandler StammMenubarKolonne.btnPositionEdit.Click, AddressOf Me.Event_btnPositionEdit_Click

            AddHandler StammMenubarMitarbeiter.btnPositionDelete.Click, AddressOf Me.Event_btnPositionDelete_Click
            AddHandler StammMenubarFahrzeug.btnPositionDelete.Click, AddressOf Me.Event_btnPositionDelete_Click
            AddHandler StammMenubarMaschine.btnPositionDelete.Click, AddressOf Me.Event_btnPositionDelete_Click
            AddHandler StammMenubarProjektArt.btnPositionDelete.Click, AddressOf Me.Event_btnPositionDelete_Click
            AddHandler StammMenubarKolonne.btnPositionDelete.Click, AddressOf Me.Event_btnPositionDelete_Click

            AddHandler StammMenubarMitarbeiter.btnPositionInsert.Click, AddressOf Me.Event_btnPositionInsert_Click
            AddHandler StammMenubarFahrzeug.btnPositionInsert.Click, AddressOf Me.Event_btnPositionInsert_Click
            AddHandler StammMenubarMaschine.btnPositionInsert.Click, AddressOf Me.Event_btnPositionInsert_Click
            AddHandler StammMenubarProjektArt.btnPositionInsert.Click, AddressOf Me.Event_btnPositionInsert_Click
            AddHandler StammMenubarKolonne.btnPositionInsert.Click, AddressOf Me.Event_btnPositionInsert_Click

            AddHandler StammMenubarMitarbeiter.btnExit.Click, AddressOf Me.Event_btnExit_Click
            AddHandler StammMenubarFahrzeug.btnExit.Click, AddressOf Me.Event_btnExit_Click
            AddHandler StammMenubarMaschine.btnExit.Click, AddressOf Me.Event_btnExit_Click
            AddHandler StammMenubarProjektArt.btnExit.Click, AddressOf Me.Event_btnExit_Click
            AddHandler StammMenubarKolonne.btnExit.Click, AddressOf Me.Event_btnExit_Click

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets _Modus to Edit before opening details, so a later OK click updates rather than inserts.
    ''' Select Case True takes the first tile, in the listed order, whose state is Maximized. If no
    ''' tile is maximized, only the mode changes.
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

                Case radtivitmProjektart.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetails(radgrdProjektArt)

                Case radtivitmKolonne.TileState = TileViewItemState.Maximized
                    SelectRowAndOpenDetails(radgrdKolonne)

            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes from the maximized tile's list. Unlike edit and insert, this leaves _Modus
    ''' unchanged, because deletion asks for confirmation and writes to the store at once.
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

                Case radtivitmProjektart.TileState = TileViewItemState.Maximized
                    ProjektArtDelete()

                Case radtivitmKolonne.TileState = TileViewItemState.Maximized
                    KolonneDelete()

            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets _Modus to Insert and adds a new row for the maximized tile. The values 1 and 2 passed
    ''' to FahrzeugMaschineInsert select the vehicle and device lists, which share the
    ''' FahrzeugMaschine type.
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

                Case radtivitmProjektart.TileState = TileViewItemState.Maximized
                    ProjektArtInsert()

                Case radtivitmKolonne.TileState = TileViewItemState.Maximized
                    KolonneInsert()

            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, deletes the record by FM_Index in the store, then removes the same
    ''' object from the bound list and refreshes the vehicle summary. The store call comes first, so
    ''' if it throws the list is left unchanged. With nothing selected, the method does nothing.
    ''' </summary>
    Private Sub FahrzeugDelete()
        Try
            If Not IsNothing(radgrdFahrzeug.SelectedItem) Then
                Dim fahrzeug As FahrzeugMaschine = radgrdFahrzeug.SelectedItem
                If MessageBox.Show("Wollen Sie das Fahrzeug: " & fahrzeug.Bezeichnung & " löschen?", "Fahrzeug-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    BZPData.ProjektData.DeleteFahrzeugMaschine(fahrzeug.FM_Index)

                    _StammFahrzeuge.Remove(fahrzeug)

                    ' Rebind makes the grid pick up the removal, because a plain List raises no
                    ' change notifications of its own.
                    radgrdFahrzeug.Rebind()
                    SetStatistik(1)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            ' Resets the cursor on every exit path, including the error path.
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Follows the same sequence as vehicle deletion, for the device list. Vehicles and devices are
    ''' deleted through the same store call keyed on FM_Index, and summary section 2 is refreshed.
    ''' </summary>
    Private Sub MaschineDelete()
        Try
            If Not IsNothing(radgrdMaschine.SelectedItem) Then
                Dim maschine As FahrzeugMaschine = radgrdMaschine.SelectedItem
                If MessageBox.Show("Wollen Sie das Gerät: " & maschine.Bezeichnung & " löschen?", "Geräte-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    BZPData.ProjektData.DeleteFahrzeugMaschine(maschine.FM_Index)

                    _StammMaschinen.Remove(maschine)

                    radgrdMaschine.Rebind()
                    SetStatistik(2)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Confirms, deletes by PA_Index in the store, then drops the object from the bound list and
    ''' refreshes the project type summary (section 3).
    ''' </summary>
    Private Sub ProjektArtDelete()
        Try
            If Not IsNothing(radgrdProjektArt.SelectedItem) Then
                Dim selProjektArt As ProjektArt = radgrdProjektArt.SelectedItem
                If MessageBox.Show("Wollen Sie die Projektart: " & selProjektArt.Bezeichnung & " löschen?", "Projektarten-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    BZPData.ProjektData.DeleteProjektart(selProjektArt.PA_Index)

                    _StammProjektarten.Remove(selProjektArt)

                    radgrdProjektArt.Rebind()
                    SetStatistik(3)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Applies a retention rule before deleting an employee. Deletion is allowed only when an exit
    ''' date is set and at least two years have passed since that date; otherwise an information
    ''' message is shown and nothing is deleted.
    ''' </summary>
    Private Sub MitarbeiterDelete()
        Try
            If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                Dim selMitarbeiter As Mitarbeiter = radgrdMitarbeiter.SelectedItem

                Dim boQuit As Boolean = True
                If IsNothing(selMitarbeiter.DatumAustritt) Then
                    boQuit = False
                Else
                    Dim dtmAus As DateTime = selMitarbeiter.DatumAustritt.Value
                    ' Deletion stays blocked while the exit date plus two years is after today.
                    ' For an exit date D, every day before D plus two years is blocked. The day D
                    ' plus two years itself is allowed, because the comparison is strictly
                    ' greater.
                    If DateAdd(DateInterval.Year, 2, dtmAus) > Date.Today Then
                        boQuit = False
                    End If
                End If

                If boQuit = True Then

                    If MessageBox.Show("Wollen Sie den Mitarbeiter: " & selMitarbeiter.Name1 & " löschen?", "Mitarbeiter-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        ' Employees are deleted by their personal number Nummer, not by RecordNr.
                        BZPData.ProjektData.DeleteMitarbeiter(selMitarbeiter.Nummer)

                        _StammMitarbeiter.Remove(selMitarbeiter)

                        radgrdMitarbeiter.Rebind()
                        ' 0 refreshes all summary sections, which includes the employee one.
                        SetStatistik(0)
                    End If
                Else
                    MessageBox.Show("Mitarbeiter dürfen frühestens 2 Jahre nach dem Austritt gelöscht werden.", _
                                    "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Confirms, deletes by KO_Index in the store, then removes the crew from the bound list and
    ''' refreshes the crew summary (section 4).
    ''' </summary>
    Private Sub KolonneDelete()
        Try
            If Not IsNothing(radgrdKolonne.SelectedItem) Then
                Dim selKolonne As Kolonne = radgrdKolonne.SelectedItem
                If MessageBox.Show("Wollen Sie die Kolonne: " & selKolonne.Bezeichnung & " löschen?", "Kolonnen-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    BZPData.ProjektData.DeleteKolonne(selKolonne.KO_Index)

                    _StammKolonnen.Remove(selKolonne)

                    radgrdKolonne.Rebind()
                    SetStatistik(4)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Adds an unsaved crew with default values to the bound list and opens its details. The record
    ''' reaches the store only when the OK handler runs with _Modus set to Insert; Cancel in that
    ''' mode removes it again. The default name uses the count before adding, so with 5 crews the
    ''' new one is named "Kolonne-6".
    ''' </summary>
    Private Sub KolonneInsert()
        Try
            Dim intMAnz As Integer = _StammKolonnen.Count

            If MessageBox.Show("Wollen Sie eine neue Kolonne hinzufügen?", "Kolonne-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Me.Cursor = Cursors.Wait

                ' The new index is one above the highest KO_Index currently in the crew grid's
                ' source, unsaved rows included.
                Dim intKO_Index As Integer = GetNewKOIndex()

                ' Liste mit Mitarbeiterinformationen belegen
                Dim _StammMitarbeiter As New List(Of Mitarbeiter)
                ' The local list declared above shadows the field of the same name inside this
                ' method, so the editor's employee list is not touched. Each copy is built from
                ' AppSettings.Mitarbeiter and carries only name and number, with Checked cleared,
                ' so a new crew starts with no member ticked.
                For Each m As Mitarbeiter In AppSettings.Mitarbeiter
                    _StammMitarbeiter.Add(New Mitarbeiter With {.Name1 = m.Name1, .Nummer = m.Nummer, .Checked = False})
                Next

                ' New crews default to navy. MediaColor and MediaBrush are both set, matching the
                ' colour picker handler, which always updates the two together.
                Dim cl As Color = Colors.Navy
                Dim br As Brush = New SolidColorBrush(Colors.Navy)
                Dim neweq As New Kolonne With {.KO_Index = intKO_Index, _
                    .Bezeichnung = "Kolonne-" & (intMAnz + 1).ToString, _
                    .KurzBezeichnung = "???", _
                    .Mitarbeiter = _StammMitarbeiter, _
                    .MediaColor = cl, .MediaBrush = br}
                _StammKolonnen.Add(neweq)

                ' The rebind must come before selecting so the grid knows the new object.
                ' Scrolling to the last index and calling UpdateLayout make the grid generate that
                ' row's container, which SelectRowAndOpenDetails needs: ContainerFromItem returns
                ' Nothing for rows whose container has not been generated yet.
                With radgrdKolonne
                    .Rebind()
                    .SelectedItem = _StammKolonnen(_StammKolonnen.Count - 1) ' um bei eingeschaltetem MultiSelect nur das gewünschte Element anzuwählen!
                    .BringIndexIntoView(_StammKolonnen.Count - 1)
                    .ScrollIndexIntoView(_StammKolonnen.Count - 1)
                    .UpdateLayout()
                    SelectRowAndOpenDetails(radgrdKolonne)
                End With

                SetStatistik(4)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Returns one more than the highest KO_Index in the crew grid's source, or 1 for an empty
    ''' source because the running maximum starts at 0. Example: indices 3, 7 and 5 give 8. On an
    ''' exception the error dialog is shown and the function returns the default value 0.
    ''' </summary>
    Private Function GetNewKOIndex() As Long
        Try
            Dim ko_index As Long = 0

            For Each kol As Kolonne In CType(radgrdKolonne.ItemsSource, System.Collections.IEnumerable)
                If kol.KO_Index > ko_index Then
                    ko_index = kol.KO_Index
                End If
            Next

            Return ko_index + 1

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' pintTyp 1 means vehicle and any other value means device. The value chooses the label, list,
    ''' grid and summary section, and it is also passed to GetNewFMIndex. The default name uses the
    ''' list count before adding, so 4 vehicles give "Fahrzeug-5". The object stays in memory only
    ''' until OK is clicked in Insert mode.
    ''' </summary>
    Private Sub FahrzeugMaschineInsert(ByVal pintTyp As Integer)
        Try
            ' IIf evaluates both branches and returns Object; the result is converted implicitly
            ' to String here and to Integer on the next line.
            Dim sTyp As String = IIf(pintTyp = 1, "Fahrzeug", "Gerät")
            Dim intMAnz As Integer = IIf(pintTyp = 1, _StammFahrzeuge.Count, _StammMaschinen.Count)

            If MessageBox.Show("Wollen Sie ein neues " & sTyp & " hinzufügen?", sTyp & "-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Me.Cursor = Cursors.Wait

                ' Unlike crews and project types, this index comes from the planning data layer by
                ' resource type, not from the grid's own list.
                Dim lngFM_Index As Long = GetNewFMIndex(pintTyp)

                Dim neweq As New FahrzeugMaschine With {.Anzeigen = True, .Bezeichnung = sTyp & "-" & (intMAnz + 1).ToString, _
                    .FM_Index = lngFM_Index}

                If pintTyp = 1 Then
                    _StammFahrzeuge.Add(neweq)

                    With radgrdFahrzeug
                        .Rebind()
                        .SelectedItem = _StammFahrzeuge(_StammFahrzeuge.Count - 1) ' um bei eingeschaltetem MultiSelect nur das gewünschte Element anzuwählen!
                        .BringIndexIntoView(_StammFahrzeuge.Count - 1)
                        .ScrollIndexIntoView(_StammFahrzeuge.Count - 1)
                        .UpdateLayout()
                        SelectRowAndOpenDetails(radgrdFahrzeug)
                    End With

                    SetStatistik(1)
                Else
                    _StammMaschinen.Add(neweq)
                    With radgrdMaschine
                        .Rebind()
                        .SelectedItem = _StammMaschinen(_StammMaschinen.Count - 1) ' um bei eingeschaltetem MultiSelect nur das gewünschte Element anzuwählen!
                        .BringIndexIntoView(_StammMaschinen.Count - 1)
                        .ScrollIndexIntoView(_StammMaschinen.Count - 1)
                        .UpdateLayout()
                        SelectRowAndOpenDetails(radgrdMaschine)
                    End With

                    SetStatistik(2)
                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Adds an unsaved project type named from the count before adding, so 2 existing types give
    ''' "Projektart-3". Its index is one above the highest in the grid. It is then selected,
    ''' scrolled into view and its details are opened, the same way as for crews.
    ''' </summary>
    Private Sub ProjektArtInsert()
        Try
            Dim intMAnz As Integer = _StammProjektarten.Count

            If MessageBox.Show("Wollen Sie eine neue Projektart hinzufügen?", "Projektart-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Me.Cursor = Cursors.Wait

                Dim lngPA_Index As Long = GetNewPAIndex()

                Dim neweq As New ProjektArt With {.Bezeichnung = "Projektart-" & (intMAnz + 1).ToString, .PA_Index = lngPA_Index}
                _StammProjektarten.Add(neweq)

                With radgrdProjektArt
                    .Rebind()
                    .SelectedItem = _StammProjektarten(_StammProjektarten.Count - 1) ' um bei eingeschaltetem MultiSelect nur das gewünschte Element anzuwählen!
                    .BringIndexIntoView(_StammProjektarten.Count - 1)
                    .ScrollIndexIntoView(_StammProjektarten.Count - 1)
                    .UpdateLayout()
                    SelectRowAndOpenDetails(radgrdProjektArt)
                End With

                SetStatistik(3)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Adds an unsaved employee with the lowest free personal number, today's entry date, no exit
    ''' date and the active flag set, named after the number, e.g. "Mitarbeiter-0003". RecordNr is
    ''' fetched from the store here, so the object already carries it when the OK handler inserts
    ''' the record. Cancel in Insert mode drops it from the list.
    ''' </summary>
    Private Sub MitarbeiterInsert()
        Try
            If MessageBox.Show("Wollen Sie einen neuen Mitarbeiter hinzufügen?", "Mitarbeiter-Stammdaten...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Me.Cursor = Cursors.Wait

                Dim strPersNr As String = GetNewPersonalNummer()

                Dim negu As New Mitarbeiter With {.Aktiv = True, .DatumAustritt = Nothing, _
                    .DatumEintritt = Date.Today, .Name1 = "Mitarbeiter-" & strPersNr, _
                    .Nummer = strPersNr}
                negu.RecordNr = BZPData.ProjektData.GetNewRecordNrMitarbeiter()
                _StammMitarbeiter.Add(negu)

                With radgrdMitarbeiter
                    .Rebind()
                    .SelectedItem = _StammMitarbeiter(_StammMitarbeiter.Count - 1) ' um bei eingeschaltetem MultiSelect nur das gewünschte Element anzuwählen!
                    .BringIndexIntoView(_StammMitarbeiter.Count - 1)
                    .ScrollIndexIntoView(_StammMitarbeiter.Count - 1)
                    .UpdateLayout()
                    ' The employee-specific details method also copies the row's current values
                    ' into the _Reset fields before expanding.
                    SelectRowAndOpenDetailsMitarbeiter()
                End With

                SetStatistik(0)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            Me.Cursor = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Closing raises Closed, whose handler refreshes the AppSettings lists.
    ''' </summary>
    Private Sub Event_btnExit_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Converts the number to ResourceTyp by value, so the enum member used is the one whose value
    ''' equals pintTyp; PlanBZPData computes the new index from it. On an exception the dialog is
    ''' shown and Return Nothing yields 0 for a Long.
    ''' </summary>
    Private Function GetNewFMIndex(ByVal pintTyp As Integer) As Long
        Try
            Dim typ As CommonPlanMILALIA.Classes.ResourceTyp = CType(pintTyp, CommonPlanMILALIA.Classes.ResourceTyp)
            Return CommonPlanBZP.Classes.PlanBZPData.GetNewFMIndex(typ)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the highest PA_Index in the project type grid's source, or 1 for an
    ''' empty list. Example: indices 1, 2 and 9 give 10. The Count check casts ItemsSource to
    ''' List(Of ProjektArt), so the source must be that list type. On an exception the default value
    ''' 0 is returned after the error dialog.
    ''' </summary>
    Private Function GetNewPAIndex() As Long
        Try
            Dim intPAIndex As Long = 0

            If CType(radgrdProjektArt.ItemsSource, List(Of ProjektArt)).Count = 0 Then
                Return 1
            End If

            For Each pa As ProjektArt In CType(radgrdProjektArt.ItemsSource, System.Collections.IEnumerable)
                If pa.PA_Index > intPAIndex Then
                    intPAIndex = pa.PA_Index
                End If
            Next

            Return intPAIndex + 1

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Finds the smallest positive number not yet used as a personal number and returns it padded
    ''' to four digits. Numbers that do not parse as Integer are ignored. Example: existing "0001",
    ''' "0002", "0004" and "X1" give 3, returned as "0003". PadLeft only pads and never truncates,
    ''' so 12345 would stay five digits.
    ''' </summary>
    Private Function GetNewPersonalNummer() As String
        Try
            Dim lstNr As New List(Of Integer)

            For Each ma As Mitarbeiter In CType(radgrdMitarbeiter.ItemsSource, System.Collections.IEnumerable)
                Dim nr As Integer
                If Integer.TryParse(ma.Nummer, nr) Then
                    lstNr.Add(nr)
                End If
            Next

            Dim intIndex As Integer = 1
            ' The loop ends because the list holds finitely many numbers, so some positive integer
            ' is always missing from it.
            Do
                If lstNr.IndexOf(intIndex) < 0 Then
                    Return intIndex.ToString.PadLeft(4, "0"c)
                End If
                intIndex += 1
            Loop
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Loads all five lists from the store and binds each field instance as its grid's ItemsSource.
    ''' The insert and delete methods then change these same lists and call Rebind, so field and
    ''' grid must keep pointing at the same instance. The first argument of
    ''' GetDataFahrzeugeMaschinen is True for vehicles and False for devices.
    ''' </summary>
    Private Sub GetDataDataStammdaten()
        Try
            _StammMitarbeiter = BZPData.ProjektData.GetDataMitarbeiter(False, False)
            radgrdMitarbeiter.ItemsSource = _StammMitarbeiter

            _StammFahrzeuge = BZPData.ProjektData.GetDataFahrzeugeMaschinen(True, False)
            radgrdFahrzeug.ItemsSource = _StammFahrzeuge

            _StammMaschinen = BZPData.ProjektData.GetDataFahrzeugeMaschinen(False, False)
            radgrdMaschine.ItemsSource = _StammMaschinen

            _StammProjektarten = BZPData.ProjektData.GetDataProjektArten()
            radgrdProjektArt.ItemsSource = _StammProjektarten

            _StammKolonnen = BZPData.ProjektData.GetDataKolonnen(False)
            radgrdKolonne.ItemsSource = _StammKolonnen

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Maximizes the tile that belongs to the clicked open link. For the crew tile this also
    ''' triggers the reload in radtivitmKolonne_TileStateChanged.
    ''' </summary>
    Private Sub Event_Hyperlink_Click(sender As Object, e As RoutedEventArgs) Handles hypMitarbeiterOpen.Click, hypFahrzeugOpen.Click, hypMaschineOpen.Click, hypProjektArtOpen.Click, hypKolonneOpen.Click
        Try
            Select Case True
                Case sender Is hypMitarbeiterOpen
                    radtivitmMitarbeiter.TileState = TileViewItemState.Maximized

                Case sender Is hypFahrzeugOpen
                    radtivitmFahrzeug.TileState = TileViewItemState.Maximized

                Case sender Is hypMaschineOpen
                    radtivitmMaschine.TileState = TileViewItemState.Maximized

                Case sender Is hypProjektArtOpen
                    radtivitmProjektart.TileState = TileViewItemState.Maximized

                Case sender Is hypKolonneOpen
                    radtivitmKolonne.TileState = TileViewItemState.Maximized

            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Marks every key as handled except the top-row digits 0 to 9 and Tab. Numeric keypad keys are
    ''' separate Key members and are not in the allowed list. Senders that are not a TextBox are not
    ''' filtered at all.
    ''' </summary>
    Private Sub Event_txtNr_KeyDown(sender As Object, e As KeyEventArgs)
        If TypeOf sender Is TextBox Then
            Select Case e.Key
                Case Key.D0, Key.D1, Key.D2, Key.D3 _
                   , Key.D4 _
                   , Key.D5 _
                   , Key.D6 _
                   , Key.D7 _
                   , Key.D8 _
                   , Key.D9 _
                    , Key.Tab
                    e.Handled = False
                Case Else
                    e.Handled = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Normalises a number field when it loses focus. The trimmed text is cleaned by
    ''' RemoveSonderzeichen; an empty result shows a hint and puts "9999" in the box. A result
    ''' shorter than four characters is written back left-padded with zeros, so "42" becomes "0042".
    ''' With four or more characters the box keeps its text as typed, because the cleaned value is
    ''' written back only when padding.
    ''' </summary>
    Private Sub Event_txtNr_LostFocus(sender As Object, e As RoutedEventArgs)
        Try
            Dim txb As TextBox = sender
            Dim strNr As String = txb.Text.Trim

            strNr = BZPData.ProjektData.RemoveSonderzeichen(strNr)

            If strNr.Length = 0 Then
                MessageBox.Show("Bitte geben Sie eine gültige Nummer ein.", "Prüfe Nummer...", MessageBoxButton.OK, MessageBoxImage.Information)
                txb.Text = "9999"
                Exit Sub
            ElseIf strNr.Length < 4 Then
                txb.Text = strNr.PadLeft(4, "0"c)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Collapses every open detail section of the employee grid. In the full path it then stores
    ''' the selected employee's values in the _Reset fields and expands that row's details. A
    ''' selected item is required, because its fields are read and its container is looked up;
    ''' without one, the error dialog is shown.
    ''' </summary>
    Public Sub SelectRowAndOpenDetailsMitarbeiter(Optional pbolCloseVisibleDetails As Boolean = False)
        ' ein paar zusätzliche Steuerbefehle, um zu erzwingen, dass die Detail-Info-Sektion ausgeklappt wird!
        ' mit pbolCloseVisibleDetails werden nur die offenen Details geschlossen, die weitere Aktion wird unterbunden!

        Try
            If radgrdMitarbeiter.Items.Count = 0 Then
                Return
            End If

            Dim dRow As GridViewRow

            ' ContainerFromIndex returns Nothing for rows that have no generated container, such
            ' as rows scrolled out of view, hence the null check.
            For intIndex As Integer = 0 To radgrdMitarbeiter.Items.Count - 1
                dRow = TryCast(radgrdMitarbeiter.ItemContainerGenerator.ContainerFromIndex(intIndex), GridViewRow)
                If Not IsNothing(dRow) Then

                    If dRow.DetailsVisibility = Visibility.Visible Then
                        dRow.DetailsVisibility = Visibility.Collapsed
                    End If

                End If
            Next

            If pbolCloseVisibleDetails = True Then
                Exit Sub
            End If

            ' Sichern des ersten Wertes!
            _ResetNummer = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter).Nummer
            _ResetName1 = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter).Name1
            _ResetAktiv = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter).Aktiv
            _ResetDatumEintritt = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter).DatumEintritt
            _ResetDatumAustritt = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter).DatumAustritt
            _ResetGeburtstag = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter).Geburtstag
            _ResetStatus = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter).Status


            ' The insert methods scroll the new row into view and call UpdateLayout first so that
            ' this lookup finds a container.
            dRow = TryCast(radgrdMitarbeiter.ItemContainerGenerator.ContainerFromItem(radgrdMitarbeiter.SelectedItem), GridViewRow)
            dRow.DetailsVisibility = Visibility.Visible

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same collapse-then-expand sequence as the employee variant for any RadGridView,
    ''' without saving reset values. The OK and Cancel handlers call it with True to close the open
    ''' details after a save or discard.
    ''' </summary>
    Public Sub SelectRowAndOpenDetails(ByVal pradgrd As RadGridView, Optional pbolCloseVisibleDetails As Boolean = False)
        ' ein paar zusätzliche Steuerbefehle, um zu erzwingen, dass die Detail-Info-Sektion ausgeklappt wird!
        ' mit pbolCloseVisibleDetails werden nur die offenen Details geschlossen, die weitere Aktion wird unterbunden!

        Try
            If pradgrd.Items.Count = 0 Then
                Return
            End If

            Dim dRow As GridViewRow

            For intIndex As Integer = 0 To pradgrd.Items.Count - 1
                dRow = TryCast(pradgrd.ItemContainerGenerator.ContainerFromIndex(intIndex), GridViewRow)
                If Not IsNothing(dRow) Then

                    If dRow.DetailsVisibility = Visibility.Visible Then
                        dRow.DetailsVisibility = Visibility.Collapsed
                    End If

                End If
            Next

            If pbolCloseVisibleDetails = True Then
                Exit Sub
            End If

            dRow = TryCast(pradgrd.ItemContainerGenerator.ContainerFromItem(pradgrd.SelectedItem), GridViewRow)
            dRow.DetailsVisibility = Visibility.Visible

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reports whether an employee's personal number is free. Numbers are compared as integers, so
    ''' "0007" and "7" count as the same. A match on another record (a different RecordNr) returns
    ''' False, while a match on the employee's own record is skipped through the empty Then branch.
    ''' A new number that does not parse, and list entries that do not parse, never count as
    ''' conflicts.
    ''' </summary>
    Private Function IsNummerUnique(ByVal pMitarbeiter As Mitarbeiter) As Boolean
        Try
            Dim intValueNew As Integer = 0

            If Integer.TryParse(pMitarbeiter.Nummer, intValueNew) Then
                For Each ma As Mitarbeiter In _StammMitarbeiter
                    Dim intValueOld As Integer = 0
                    If Integer.TryParse(ma.Nummer, intValueOld) Then
                        If intValueNew = intValueOld Then
                            If pMitarbeiter.RecordNr = ma.RecordNr Then
                            Else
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

    Private Sub Event_radbtnStammFahrzeugOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not IsNothing(radgrdFahrzeug.SelectedItem) Then
                Dim fahrzeug As FahrzeugMaschine = CType(radgrdFahrzeug.SelectedItem, FahrzeugMaschine)
                ' OK and Cancel share this handler and are told apart by button name. OK updates
                ' or inserts depending on _Modus. Cancel removes the row in Insert mode; in Edit
                ' mode it reloads the list from the store, so values already written through the
                ' TwoWay bindings are dropped.
                If CType(sender, RadButton).Name = "radbtnStammFahrzeugOK" Then
                    If _Modus = ModusTyp.Edit Then
                        BZPData.ProjektData.UpateFahrzeugMaschine(fahrzeug)
                    ElseIf _Modus = ModusTyp.Insert Then
                        BZPData.ProjektData.InsertFahrzeugMaschine(fahrzeug)
                    End If
                Else
                    If CType(sender, RadButton).Name = "radbtnStammFahrzeugCancel" Then
                        If _Modus = ModusTyp.Insert Then
                            _StammFahrzeuge.Remove(fahrzeug)
                        ElseIf _Modus = ModusTyp.Edit Then
                            SelectRowAndOpenDetails(radgrdFahrzeug, True)
                            ' The grid is pointed at the freshly loaded list, so the field and
                            ' ItemsSource stay the same instance for later inserts and deletes.
                            _StammFahrzeuge = BZPData.ProjektData.GetDataFahrzeugeMaschinen(True, False)
                            radgrdFahrzeug.ItemsSource = _StammFahrzeuge
                        End If
                    End If
                End If

                ' These steps run for both buttons and in either mode. After a save or discard the
                ' details are closed, and the count reflects any row inserted or removed.
                SelectRowAndOpenDetails(radgrdFahrzeug, True)
                SetStatistik(1)
                radgrdFahrzeug.Rebind()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' OK writes according to _Modus, as the vehicle handler does. Cancel removes the row only in
    ''' Insert mode; in Edit mode no reload happens here, so the in-memory crew keeps the values it
    ''' holds when the details close.
    ''' </summary>
    Private Sub Event_radbtnStammKolonneOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not IsNothing(radgrdKolonne.SelectedItem) Then
                Dim selKolonne As Kolonne = CType(radgrdKolonne.SelectedItem, Kolonne)
                If CType(sender, RadButton).Name = "radbtnStammKolonneOK" Then
                    If _Modus = ModusTyp.Edit Then
                        BZPData.ProjektData.UpateKolonne(selKolonne)
                    ElseIf _Modus = ModusTyp.Insert Then
                        BZPData.ProjektData.InsertKolonne(selKolonne)
                    End If
                Else
                    If CType(sender, RadButton).Name = "radbtnStammKolonneCancel" Then
                        If _Modus = ModusTyp.Insert Then
                            _StammKolonnen.Remove(selKolonne)
                        End If
                    End If
                End If

                SelectRowAndOpenDetails(radgrdKolonne, True)
                SetStatistik(4)
                radgrdKolonne.Rebind()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Device counterpart of the vehicle handler. On Cancel in Edit mode it reloads the device list
    ''' (first argument False), and afterwards it refreshes summary section 2.
    ''' </summary>
    Private Sub Event_radbtnStammMaschineOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not IsNothing(radgrdMaschine.SelectedItem) Then
                Dim maschine As FahrzeugMaschine = CType(radgrdMaschine.SelectedItem, FahrzeugMaschine)
                If CType(sender, RadButton).Name = "radbtnStammMaschineOK" Then
                    If _Modus = ModusTyp.Edit Then
                        BZPData.ProjektData.UpateFahrzeugMaschine(maschine)
                    ElseIf _Modus = ModusTyp.Insert Then
                        BZPData.ProjektData.InsertFahrzeugMaschine(maschine)
                    End If
                Else
                    If CType(sender, RadButton).Name = "radbtnStammMaschineCancel" Then
                        If _Modus = ModusTyp.Insert Then
                            _StammMaschinen.Remove(maschine)
                        ElseIf _Modus = ModusTyp.Edit Then
                            SelectRowAndOpenDetails(radgrdMaschine, True)
                            _StammMaschinen = BZPData.ProjektData.GetDataFahrzeugeMaschinen(False, False)
                            radgrdMaschine.ItemsSource = _StammMaschinen
                        End If
                    End If
                End If

                SelectRowAndOpenDetails(radgrdMaschine, True)
                SetStatistik(2)
                radgrdMaschine.Rebind()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Project type counterpart. As in the crew handler, Cancel in Edit mode only closes the
    ''' details without reloading, so colours chosen through the picker stay on the object.
    ''' </summary>
    Private Sub Event_radbtnStammProjektArtOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not IsNothing(radgrdProjektArt.SelectedItem) Then
                Dim selProjektArt As ProjektArt = CType(radgrdProjektArt.SelectedItem, ProjektArt)
                If CType(sender, RadButton).Name = "radbtnStammProjektArtOK" Then
                    If _Modus = ModusTyp.Edit Then
                        BZPData.ProjektData.UpateProjektArt(selProjektArt)
                    ElseIf _Modus = ModusTyp.Insert Then
                        BZPData.ProjektData.InsertProjektart(selProjektArt)
                    End If
                Else
                    If CType(sender, RadButton).Name = "radbtnStammProjektArtCancel" Then
                        If _Modus = ModusTyp.Insert Then
                            _StammProjektarten.Remove(selProjektArt)
                        End If
                    End If
                End If

                SelectRowAndOpenDetails(radgrdProjektArt, True)
                SetStatistik(3)
                radgrdProjektArt.Rebind()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Employee counterpart that dispatches on _Modus. The RecordNr assigned in MitarbeiterInsert
    ''' travels with the object to InsertMitarbeiter. Closing uses the general details method; with
    ''' True it stops before any reset values are taken, so it acts the same as the employee variant
    ''' would.
    ''' </summary>
    Private Sub Event_radbtnStammMitarbeiterOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                Dim selMitarbeiter As Mitarbeiter = CType(radgrdMitarbeiter.SelectedItem, Mitarbeiter)
                If CType(sender, RadButton).Name = "radbtnStammMitarbeiterOK" Then
                    If _Modus = ModusTyp.Edit Then
                        BZPData.ProjektData.UpdateMitarbeiter(selMitarbeiter)
                    ElseIf _Modus = ModusTyp.Insert Then
                        BZPData.ProjektData.InsertMitarbeiter(selMitarbeiter)
                    End If
                Else
                    If CType(sender, RadButton).Name = "radbtnStammMitarbeiterCancel" Then
                        If _Modus = ModusTyp.Insert Then
                            _StammMitarbeiter.Remove(selMitarbeiter)
                        End If
                    End If
                End If

                SelectRowAndOpenDetails(radgrdMitarbeiter, True)
                SetStatistik(0)
                radgrdMitarbeiter.Rebind()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Context-menu edit entries check for a selection, set Edit mode and open the details. The
    ''' five edit handlers differ only in the grid they use.
    ''' </summary>
    Private Sub Event_radmnuFahrzeugEdit_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdFahrzeug.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdFahrzeug)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMaschineEdit_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMaschine.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdMaschine)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuProjektArtEdit_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdProjektArt.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdProjektArt)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The employee entry uses the employee-specific details method, so the reset values are
    ''' captured.
    ''' </summary>
    Private Sub Event_radmnuMitarbeiterEdit_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetailsMitarbeiter()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuKolonneEdit_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdKolonne.SelectedItem) Then
                _Modus = ModusTyp.Edit
                SelectRowAndOpenDetails(radgrdKolonne)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Context-menu deletes check for a selection and delegate; the delete methods repeat the check
    ''' and handle the confirmation.
    ''' </summary>
    Private Sub Event_radmnuFahrzeugDelete_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdFahrzeug.SelectedItem) Then
                FahrzeugDelete()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMaschineDelete_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMaschine.SelectedItem) Then
                MaschineDelete()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuProjektartDelete_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdProjektArt.SelectedItem) Then
                ProjektArtDelete()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuMitarbeiterDelete_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdMitarbeiter.SelectedItem) Then
                MitarbeiterDelete()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuKolonneDelete_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            If Not IsNothing(radgrdKolonne.SelectedItem) Then
                KolonneDelete()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Insert mode before adding so the later OK click inserts; 1 selects the vehicle list.
    ''' </summary>
    Private Sub Event_radmnuFahrzeugAdd_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            FahrzeugMaschineInsert(1)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' 2 selects the device list.
    ''' </summary>
    Private Sub Event_radmnuMaschineAdd_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            FahrzeugMaschineInsert(2)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuKolonneAdd_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            ' 2 is the value of ModusTyp.Insert; _Modus is an Integer, so the literal is stored as
            ' is.
            _Modus = 2
            KolonneInsert()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The picker's Tag carries the PA_Index of the project type it belongs to. The matching object
    ''' in the grid source gets the chosen colour and a new SolidColorBrush built from it. Only the
    ''' in-memory object changes here; nothing is written to the store. If no object has that index,
    ''' Find returns Nothing and the assignment ends in the error dialog.
    ''' </summary>
    Private Sub Event_radcpiFarbeProjektart_SelectedColorChanged(sender As Object, e As EventArgs)
        Try
            Dim intProjektart As Integer = CInt(CType(sender, RadColorPicker).Tag)
            Dim lstProjektarten As List(Of ProjektArt) = CType(radgrdProjektArt.ItemsSource, List(Of ProjektArt))
            Dim pro As ProjektArt = lstProjektarten.Find(Function(o) o.PA_Index = intProjektart)

            If Not IsNothing(CType(sender, RadColorPicker).SelectedColor) Then
                pro.MediaColor = CType(sender, RadColorPicker).SelectedColor
                pro.MediaBrush = New SolidColorBrush(pro.MediaColor)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Crew counterpart of the project type picker, with the Tag carrying KO_Index. ItemsSource
    ''' must be a List(Of Kolonne) for the cast and Find to work.
    ''' </summary>
    Private Sub Event_radcpiFarbeKolonne_SelectedColorChanged(sender As Object, e As EventArgs)
        Try
            Dim intKolonne As Integer = CInt(CType(sender, RadColorPicker).Tag)
            Dim lstKolonnen As List(Of Kolonne) = CType(radgrdKolonne.ItemsSource, List(Of Kolonne))
            Dim knn As Kolonne = lstKolonnen.Find(Function(o) o.KO_Index = intKolonne)

            If Not IsNothing(CType(sender, RadColorPicker).SelectedColor) Then
                knn.MediaColor = CType(sender, RadColorPicker).SelectedColor
                knn.MediaBrush = New SolidColorBrush(knn.MediaColor)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Insert mode so the OK click after editing the new project type inserts it.
    ''' </summary>
    Private Sub Event_radmnuProjektartAdd_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            ProjektArtInsert()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets Insert mode so the OK click after editing the new employee inserts it.
    ''' </summary>
    Private Sub Event_radmnuMitarbeiterAdd_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            _Modus = ModusTyp.Insert
            MitarbeiterInsert()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking an employee row starts editing the selected employee; without a selection
    ''' nothing happens.
    ''' </summary>
    Private Sub Event_radgrdMitarbeiter_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdMitarbeiter.MouseDoubleClick
        If IsNothing(radgrdMitarbeiter.SelectedItem) Then
            Return
        End If

        _Modus = ModusTyp.Edit
        SelectRowAndOpenDetailsMitarbeiter()
    End Sub

    ''' <summary>
    ''' The vehicle, device and project type grids follow the same double-click pattern with the
    ''' general details method.
    ''' </summary>
    Private Sub Event_radgrdFahrzeug_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdFahrzeug.MouseDoubleClick
        If IsNothing(radgrdFahrzeug.SelectedItem) Then
            Exit Sub
        End If

        _Modus = ModusTyp.Edit
        SelectRowAndOpenDetails(radgrdFahrzeug)
    End Sub

    Private Sub Event_radgrdMaschine_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdMaschine.MouseDoubleClick
        If IsNothing(radgrdMaschine.SelectedItem) Then
            Exit Sub
        End If

        _Modus = ModusTyp.Edit
        SelectRowAndOpenDetails(radgrdMaschine)
    End Sub

    Private Sub Event_radgrdProjektArt_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdProjektArt.MouseDoubleClick
        If IsNothing(radgrdProjektArt.SelectedItem) Then
            Exit Sub
        End If

        _Modus = ModusTyp.Edit
        SelectRowAndOpenDetails(radgrdProjektArt)
    End Sub

    ''' <summary>
    ''' The crew grid ignores double clicks while the selected row's details are open, so a double
    ''' click inside the open detail area does not run the collapse-and-reopen sequence. With no
    ''' selection, ContainerFromItem yields Nothing and the code falls through to the selection
    ''' check.
    ''' </summary>
    Private Sub Event_radgrdKolonne_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdKolonne.MouseDoubleClick
        ' Abfrage auf ausgeklappte Detailsteue in GridView!
        Dim dRow As GridViewRow = TryCast(radgrdKolonne.ItemContainerGenerator.ContainerFromItem(radgrdKolonne.SelectedItem), GridViewRow)
        If Not dRow Is Nothing AndAlso dRow.DetailsVisibility = Visibility.Visible Then
            Return
        End If

        If IsNothing(radgrdKolonne.SelectedItem) Then
            Exit Sub
        End If

        _Modus = ModusTyp.Edit
        SelectRowAndOpenDetails(radgrdKolonne)
    End Sub

    ''' <summary>
    ''' Selects all text and focuses a detail text box when it appears, so typing replaces a default
    ''' value such as "Kolonne-6" or "Mitarbeiter-0003".
    ''' </summary>
    Private Sub Event_TextFieldDetail_Loaded(sender As Object, e As RoutedEventArgs)
        If TypeOf sender Is TextBox Then
            CType(sender, TextBox).SelectAll()
            CType(sender, TextBox).Focus()
        End If
    End Sub

    ''' <summary>
    ''' When a nested grid inside the crew details loads, binds it to the Mitarbeiter list of the
    ''' currently selected crew. For a new crew, that is the unchecked copy built in KolonneInsert.
    ''' </summary>
    Private Sub Event_radgrdKolonneMitarbeiter_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is RadGridView Then
                CType(sender, RadGridView).ItemsSource = CType(radgrdKolonne.SelectedItem, Kolonne).Mitarbeiter
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Strips special characters from a text box when it loses focus, using the same
    ''' RemoveSonderzeichen routine as the number fields.
    ''' </summary>
    Private Sub Event_CheckSonderzeichen_LostFocus(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is TextBox Then
                Dim txt As TextBox = sender
                txt.Text = BZPData.ProjektData.RemoveSonderzeichen(txt.Text)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region ' Events (handler)

#Region "Constructor(s)"

    ''' <summary>
    ''' pintResourceTyp selects the tile maximized on load (0 employees, 1 vehicles, 2 devices, 3
    ''' project types, 4 crews). It is stored here and read in the Loaded handler, after
    ''' InitializeComponent has created the tiles.
    ''' </summary>
    Public Sub New(Optional ByVal pintResourceTyp As Integer = 0)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If Not IsNothing(pintResourceTyp) Then
            _DefaultResource = pintResourceTyp
        End If

    End Sub

#End Region ' Constructor(s)

#Region "Properties"

    ''' <summary>
    ''' Holds a ModusTyp value as an Integer. Every edit and insert entry point writes it and the OK
    ''' and Cancel handlers read it; it stays 0 until the first such entry.
    ''' </summary>
    Private _Modus As Integer

    ''' <summary>
    ''' Index of the tile to maximize on load, set by the constructor.
    ''' </summary>
    Private _DefaultResource As Integer
    ''' <summary>
    ''' Each list field is the same instance as its grid's ItemsSource, and insert, delete and
    ''' reload code depends on that. Reloads replace the field and the ItemsSource together.
    ''' </summary>
    Private _StammMitarbeiter As List(Of Mitarbeiter)
    Private _StammFahrzeuge As List(Of FahrzeugMaschine)
    Private _StammKolonnen As List(Of Kolonne)
    Private _StammMaschinen As List(Of FahrzeugMaschine)
    Private _StammProjektarten As List(Of ProjektArt)

    ''' <summary>
    ''' Values of the selected employee, copied by SelectRowAndOpenDetailsMitarbeiter each time it
    ''' opens details.
    ''' </summary>
    Private _ResetNummer As String
    Private _ResetName1 As String
    Private _ResetAktiv As Boolean
    Private _ResetDatumEintritt As DateTime?
    Private _ResetDatumAustritt As DateTime?
    Private _ResetGeburtstag As DateTime?
    Private _ResetStatus As Integer

#End Region ' Properties

End Class
