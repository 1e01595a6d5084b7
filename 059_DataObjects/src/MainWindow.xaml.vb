' Fills the main window's tile view for the selected day with one tile per planned project and,
' when the day has work orders, one more tile listing them. SetProjektDataIntoView either rebuilds
' all tiles, first working out column count, column width and row height from the view size and
' settings, or, given a project number and repair flag, only re-sorts and refreshes that project's
' position list. Work-order projects stay hidden unless their "P"/"R"-prefixed key matches the
' shared DroppedArbAuftrag, which is cleared once its tile is built, so the next rebuild (the
' close button's) leaves it out again. Each project tile hosts a WinPlanerProjekt control bound to
' the project's own position list, and both modes end by recomputing position references and
' utilization. The click handlers rebuild the view, open a work order for editing, or switch
' between the day and week views.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows
Imports Common.VB.Dialogs

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Key of the one work-order project to show as a tile on the next full rebuild, built as "R"
    ''' for a repair or "P" otherwise, followed by PrjNr. For example, "P1234" shows the non-repair
    ''' work order 1234. It is Shared so other code can set it, and it is cleared when the matching
    ''' tile is built, so it is used only once.
    ''' </summary>
    Public Shared Property DroppedArbAuftrag As String

    '####################################################################################################################################################
    ' Projektdaten gemäß Auswahl darstellen
    '####################################################################################################################################################

    ''' <summary>
    ''' Width of the description column of the project tile being built, as SetProjektDataIntoView computes it.
    ''' </summary>
    Private dblColWidthBezeichnungNeu As Double

    ''' <summary>
    ''' Gives a position of the tile the tile's description column width, as the week views do.
    ''' </summary>
    Private Sub Projektdaten(pDOPosition As DataObjectProjektPosition)
        ' Runs once per position from SetProjektDataIntoView, after the field has been set for the
        ' current project, so every position of that project gets the same rounded width.
        pDOPosition.StdBezeichnungColWidth = CInt(dblColWidthBezeichnungNeu)
    End Sub

    ''' <summary>
    ''' With pstrPrjNr Nothing, clears and rebuilds every tile. Otherwise it keeps the existing
    ''' tiles and only re-sorts and refreshes the position list of the project matching pstrPrjNr
    ''' and pbolReparatur. Errors are shown in a message box, and the Finally block restores the
    ''' cursor in both modes.
    ''' </summary>
    Public Sub SetProjektDataIntoView(Optional pstrPrjNr As String = Nothing, Optional pbolReparatur As Boolean = False)

        Try

            ' Set before any work, so the Finally block can always reset it, even after an
            ' exception.
            Me.Cursor = Cursors.Wait

            ' Abrufen der Bauvorhaben des aktuellen Tages
            Dim lstArbAufDataOfDay As List(Of ViewModels.ArbeitsauftragViewModel) = PlanData.ProjektData.GetDataArbeitsauftraegeTagesplanung(AppSettings.SelectedDate, False)

            ' ActualWidth des Views
            Dim dblGridShellWidth As Double = Me.grdContentProjekte.ActualWidth
            ' Decided below from the multi-line setting and applied to every new tile's tab
            ' control.
            Dim scvbarLstProjekteVis As ScrollBarVisibility

            ' Schleifen Variable und Objekte
            '_____________
            ' Anzahl der Spalten und Zeilen festlegen
            Dim intColCount As Integer
            ' Number of tiles the full rebuild will create: plain projects, plus one for the
            ' work-order list, plus one for a dropped work order.
            Dim intRowCount As Integer
            ' Projektdaten: Spaltenbreite, Zeilenhöhe
            Dim sngSingleRowCount As Single
            ' Tile height: the view height divided by the row count, but never less than the
            ' ProjektHeightDetail setting.
            Dim dblRowHeight As Double
            ' Template für Border der TileView Items
            Dim pthBorderThickness As Double = 3


            ' *************************************************************************************
            ' Neuberechnung der Spalten bei Umstellung auf die Daten-basierte Schleife
            If IsNothing(pstrPrjNr) Then

                ' Alte TileView Items löschen
                radtivProjekte.Items.Clear()
                ' Eine Spalte soll 1/3 des gesamten Bildschirms breit sein
                radtivProjekte.MinimizedColumnWidth = New GridLength(dblGridShellWidth / 3)
                ' Wie viele Spalten dürfen angezeigt werden?
                ' Wenn die minimale Spaltenbreite kleiner als die minimale Spaltenbreite der Konfigursation ist,
                ' dann minimale Spaltenbreite neu setzen
                If My.Settings.ProjektWidthDetail < radnumPrjFensterWidthDetail.Minimum Then
                    ' Keeps the stored minimum tile width within the numeric control's range and
                    ' saves it at once, so the column division below never uses a width smaller
                    ' than the control allows.
                    My.Settings.ProjektWidthDetail = CInt(radnumPrjFensterWidthDetail.Minimum)
                    ' Persisted immediately, so the corrected value is also used on the next
                    ' start.
                    My.Settings.Save()
                End If

                ' Anzahl Spalten ermitteln: Sind 3 bei 1/3 der Breite
                intColCount = CInt(Fix(radtivProjekte.ActualWidth / My.Settings.ProjektWidthDetail))


                ' Projektdaten in TileViewItems einsetzen
                ' *********************************************************************************
                ' DropObjekte und ItemsSource-Positionen anpassen
                intRowCount = AppSettings.Projekte.FindAll(Function(f) f.Arbeitsauftrag = False).Count
                ' TileView Items dort einfügen, wo mindestens 1 Projekt gefunden wurde
                If lstArbAufDataOfDay.Count > 0 Then intRowCount = intRowCount + 1
                ' Ablage für DropObjekte
                If Not IsNothing(DroppedArbAuftrag) Then
                    ' Counted before the tile loop runs, because the loop clears DroppedArbAuftrag
                    ' when it builds that tile.
                    If AppSettings.Projekte.Any(Function(f) f.Arbeitsauftrag AndAlso String.Equals(If(f.Reparatur, "R", "P") & f.PrjNr, DroppedArbAuftrag)) Then intRowCount = intRowCount + 1
                End If

                ' Spaltenzahl gemäß Rahmenbedingungen anpassen
                If intColCount > intRowCount Then intColCount = intRowCount
                ' With no tiles to show, the column count would be 0 and the ColumnWidth division
                ' below would fail. One column is forced instead.
                If intColCount = 0 Then intColCount = 1

                ' Spaltenzahl bestimmt die Spaltenbreite des Projektdetails
                radtivProjekte.ColumnsCount = intColCount
                ' Column Width in Abhängigkeit der ActualWidth [3 Spalten -> 1/3 der ActualWidth, 1 Spalte -> 100% der ActualWidth]
                radtivProjekte.ColumnWidth = New GridLength(radtivProjekte.ActualWidth / intColCount * 0.99)

                ' Anzahl der Zeilen ermitteln, jedoch muss im Rahmen einer Neuberechnung nach herausgelösten Projektdetails eine Zeile erzeugt werden, wenn keine Bauvorhbaben existieren
                ' Ansonsten wird Division durch 0 herbeigeführt
                sngSingleRowCount = 0
                ' With no tiles at all, one row is assumed so the height division below has a
                ' non-zero divisor.
                If AppSettings.Projekte.Count = 0 OrElse intRowCount = 0 Then
                    ' Also covers a list that holds only hidden work-order projects and has no day
                    ' work orders, where intRowCount is 0.
                    sngSingleRowCount = 1
                Else
                    ' The column count is capped at the row count above, so this ratio is at least
                    ' 1. Example: 5 tiles in 3 columns gives 1.667.
                    sngSingleRowCount = intRowCount / intColCount
                    ' A ratio of exactly 1 (one row) is left as is. Larger ratios are rounded up
                    ' below.
                    If sngSingleRowCount > 1 Then
                        ' Wenn Rest zwischen 0 und 1 liegt, dann wird 1 addiert
                        If sngSingleRowCount Mod 1 > 0 Then sngSingleRowCount = Fix(sngSingleRowCount) + 1
                    End If
                End If
                ' Verfügbare Zeilenhöhe in Abhängigkeit der verfügbaren Zeilenanzahl
                dblRowHeight = radtivProjekte.ActualHeight / sngSingleRowCount
                ' Wenn neue Zeilenhöhe kleiner als min Zeilenhöhe, dann auf Min setzen...
                If dblRowHeight < My.Settings.ProjektHeightDetail Then dblRowHeight = My.Settings.ProjektHeightDetail
                ' The computed height goes both to the tile view and to the height slider, so the
                ' slider shows the height in use.
                radtivProjekte.RowHeight = New GridLength(dblRowHeight)
                ' The slider gets the height rounded to an integer.
                radsldRowHeightTileView.Value = CInt(dblRowHeight)

            End If

            ' Soll Tagesplanung (mehrzeilig) angezeigt werden?
            If My.Settings.TabControlTagesplanungMehrzeilig = True Then
                ' In multi-line mode the horizontal scrollbar of each tile's tab control is
                ' switched off. Otherwise it appears only when needed.
                scvbarLstProjekteVis = ScrollBarVisibility.Disabled
            Else
                ' Auto shows the horizontal scrollbar only when the tab headers do not fit.
                scvbarLstProjekteVis = ScrollBarVisibility.Auto
            End If
            ' Sortieren der Projekte als Ausgang
            AppSettings.Projekte.Sort(AddressOf DataObjectProjekt.SortForTagesplanung)


            ' TileViewItems anlegen und mit Projekten befüllen
            For Each dtoPrjData As DataObjectProjekt In AppSettings.Projekte

                '++++++++++++++++++++++++++++++++++
                ' Projektdetails zeichnen
                '++++++++++++++++++++++++++++++++++

                ' Arbeitsaufträge ausblenden, die bereits in Dropobjekten vorhanden sind
                ' Ablage für DropObjekte
                Dim bolArbAuf As Boolean = False
                ' Work-order projects get a tile only when they match DroppedArbAuftrag. All
                ' others are skipped here in both modes, so their positions are never refreshed by
                ' this method.
                If dtoPrjData.Arbeitsauftrag = True Then
                    ' Key ermitteln
                    Dim strArbAufKey As String = "P" & dtoPrjData.PrjNr
                    ' Same key format as DroppedArbAuftrag and the count above, for example
                    ' "R1234" for a repair.
                    If dtoPrjData.Reparatur = True Then strArbAufKey = "R" & dtoPrjData.PrjNr
                    ' String.Equals treats two Nothing values as equal, so the IsNothing test is
                    ' what stops a Nothing key from matching.
                    If Not IsNothing(DroppedArbAuftrag) And String.Equals(DroppedArbAuftrag, strArbAufKey) Then
                        ' Marks this tile as getting a close button.
                        bolArbAuf = True
                        ' Cleared before the full/partial branch below, so a partial refresh also
                        ' uses up the key. Only the first matching project in sort order is shown.
                        DroppedArbAuftrag = Nothing
                    Else
                        ' Skips hidden work orders entirely, including the width calculation and
                        ' tile building.
                        Continue For
                    End If

                End If

                ' Spaltenbreite Bezeichnung neu berechnen
                ' #############################################
                ' Workaround wegen Scrollbar
                If dtoPrjData.PrjNr = "99999999" Then
                    ' Example: a ColumnWidth of 594 gives 289 px for the standard-projects tile
                    ' and 319 px for the others. In partial mode ColumnWidth is the value left by
                    ' the last full rebuild.
                    dblColWidthBezeichnungNeu = radtivProjekte.ColumnWidth.Value - 305
                Else
                    ' For every project other than "99999999", 275 px of the column is reserved
                    ' for the other columns.
                    dblColWidthBezeichnungNeu = radtivProjekte.ColumnWidth.Value - 275
                End If
                ' Workaround Anpassung, wenn Kopfrubriken nicht sichtbar sind
                If My.Settings.ProjektColHeader1Visible = False Then dblColWidthBezeichnungNeu = dblColWidthBezeichnungNeu + 25
                ' Each hidden header column gives its 25 px (the width set on colBLHeader and
                ' colTLHeader below) to the description column. Example: 319 + 25 + 25 = 369 when
                ' both are hidden, before the cap.
                If My.Settings.ProjektColHeader2Visible = False Then dblColWidthBezeichnungNeu = dblColWidthBezeichnungNeu + 25
                ' Sicherstellen, dass Maximalwert nicht 400 übersteigt
                If dblColWidthBezeichnungNeu > _dblColWidthBezeichnungMax Then dblColWidthBezeichnungNeu = _dblColWidthBezeichnungMax


                '***********************************************************************************************************
                ' Wenn keine PrjNr übergeben wurde, dann alle TileViewItems neu aufbauen ...
                ' Ansonsten nur neue Positionen des Projektes überschreiben
                If IsNothing(pstrPrjNr) = True Then

                    '#######################################################################################################
                    'TileViewItem für aktuelle Projektdetails erstellen
                    '#######################################################################################################
                    Dim lblHeader As New TextBlock With {
                        .Text = dtoPrjData.Header,
                        .FontStyle = If(dtoPrjData.Aktiviert, FontStyles.Normal, FontStyles.Italic)
                    }

                    ' Wraps the TextBlock, which shows inactive projects in italics, so it can sit
                    ' in the header grid.
                    Dim lblHeader1 As Telerik.Windows.Controls.Label = New Telerik.Windows.Controls.Label With {
                        .Content = lblHeader,
                        .HorizontalAlignment = HorizontalAlignment.Left
                    }

                    ' Header grid: the title fills the first column and the second, 45 px wide,
                    ' holds the close button if there is one.
                    Dim grdCloseArbAuf As New Grid()
                    grdCloseArbAuf.ColumnDefinitions.Add(New ColumnDefinition)
                    ' Reserved even when no close button is added, so the header title keeps the
                    ' same width on every tile.
                    grdCloseArbAuf.ColumnDefinitions.Add(New ColumnDefinition With {.Width = New GridLength(45)})

                    ' Title goes in the first (star-sized) column.
                    Grid.SetColumn(lblHeader1, 0)
                    grdCloseArbAuf.Children.Add(lblHeader1)

                    ' Image
                    If bolArbAuf = True Then

                        ' The 16 px icon inside the 25 px close button.
                        Dim objImage As New System.Windows.Controls.Image With {
                            .Height = 16,
                            .Width = 16
                        }

                        ' Relative pack URI of an image resource in the WinPlaner assembly.
                        Dim strImageSource As String = "/WinPlaner;Component/Graphics/delete_16.png"
                        ' Uniform scales the icon without distortion.
                        objImage.Stretch = Media.Stretch.Uniform
                        ' Loads the delete icon from the relative resource path above.
                        objImage.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strImageSource, UriKind.Relative))

                        ' Only the dropped work-order tile gets this button.
                        Dim btnArbAufClose As New Telerik.Windows.Controls.RadButton With {
                            .Content = objImage,
                            .ToolTip = "Arbeitsauftrag schließen...",
                            .Height = 25,
                            .Width = 25,
                            .HorizontalAlignment = HorizontalAlignment.Right,
                            .Margin = New Thickness(5, 0, 10, 0)
                        }
                        ' The handler only rebuilds the view. Because DroppedArbAuftrag was
                        ' cleared while this tile was built, the rebuild leaves this work order
                        ' out, which closes it.
                        AddHandler btnArbAufClose.Click, AddressOf Event_radbtnArbAufClose_Click

                        ' The close button takes the 45 px right-hand column.
                        Grid.SetColumn(btnArbAufClose, 1)
                        ' Added to the header grid next to the title.
                        grdCloseArbAuf.Children.Add(btnArbAufClose)

                    End If


                    ' Tag carries PrjNr. The default border is 3 px and transparent; the
                    ' standard-projects tile replaces it with a 2 px coral border.
                    Dim radtivitmNew As New Telerik.Windows.Controls.RadTileViewItem With {
                        .Header = grdCloseArbAuf,
                        .Tag = dtoPrjData.PrjNr,
                        .BorderThickness = New Thickness(pthBorderThickness),
                        .BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Transparent)
                    }
                    ' Every project tile gets the tile-state handler. The work-order list tile
                    ' built later does not.
                    AddHandler radtivitmNew.TileStateChanged, AddressOf RadTileViewItem_TileStateChanged

                    ' One new detail control per tile. Its Tag and Reparatur are what the partial
                    ' refresh uses to find it again.
                    Dim uscPrjDetails As New WinPlanerProjekt()
                    ' Sets the ScrollViewer attached property on the tab control, using the
                    ' visibility chosen before the loop.
                    uscPrjDetails.radtabProjekt.SetValue(ScrollViewer.HorizontalScrollBarVisibilityProperty, scvbarLstProjekteVis)

                    '----------------------------------
                    ' Workaround für Standard-Projekt (Formatierung)
                    If dtoPrjData.PrjNr = "99999999" Then
                        ' The project with PrjNr "99999999" is shown under this title and set
                        ' apart by its border. More of its controls are hidden further down.
                        uscPrjDetails.txbProjektPro.Text = "Standardprojekte"
                        ' Rot umrandeter TileViewItem für Standardprojekte
                        radtivitmNew.BorderThickness = New Thickness(2)
                        ' Replaces the default transparent 3 px border set above.
                        radtivitmNew.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.LightCoral)
                    End If

                    ' Bezeichnungsspalte in Spaltenbreite anpassen (für Projekte die "frisch" erstellt worden sind)
                    ' Alle Projektdaten sammeln
                    dtoPrjData.ItemsSource.ForEach(Sub(item) Projektdaten(item))
                    ' Uses the same width that was just written to the positions, so the header
                    ' column and the rows stay aligned.
                    uscPrjDetails.colBezeichnungHeader.Width = New GridLength(dblColWidthBezeichnungNeu)
                    ' Infoboard füllen
                    uscPrjDetails.txtInfotext.Text = dtoPrjData.ZusatzInfoboard

                    ' Every tile's control gets the same Name, so tiles are told apart by Tag and
                    ' Reparatur, not by Name.
                    uscPrjDetails.Name = "WinPlanerProjekt"
                    ' Matched against pstrPrjNr by a later partial refresh.
                    uscPrjDetails.Tag = dtoPrjData.PrjNr
                    ' Together with Tag, lets a partial refresh tell a project from a repair with
                    ' the same number.
                    uscPrjDetails.Reparatur = dtoPrjData.Reparatur

                    ' Zuvor unsortierte Liste sortieren, um dann richtig zuordnen zu können
                    dtoPrjData.ItemsSource.Sort(AddressOf DataObjectProjektPosition.SortPositionTypName)
                    ' Liste mit DropObjekten an die Positionsliste
                    uscPrjDetails.radlstProjekt.ItemsSource = dtoPrjData.ItemsSource

                    ' Wenn kein Projektstart angegeben ist sondern nur ein EndTermin
                    If IsNothing(dtoPrjData.PrjStart) Then
                        ' Writes the placeholder into the data object itself, so PrjStart is never
                        ' Nothing after a full rebuild. The time picker then shows 00:00.
                        dtoPrjData.PrjStart = New Date(2000, 1, 1, 0, 0, 0)
                    End If

                    ' Only hours and minutes are taken. Example: a start of 07:30:45 shows as
                    ' 07:30.
                    Dim pt1d As TimeSpan = New TimeSpan(DatePart(DateInterval.Hour, dtoPrjData.PrjStart.Value), DatePart(DateInterval.Minute, dtoPrjData.PrjStart.Value), 0)
                    ' Only the time part of the start date reaches the picker.
                    uscPrjDetails.raddtpPrjBeginn.SelectedTime = pt1d
                    ' Loads the project's notes into the tile.
                    uscPrjDetails.txtNotizen.Text = dtoPrjData.Notizen

                    ' Pinned?
                    If dtoPrjData.Pinned = True Then
                        ' A red border on the pin button marks a pinned project. Unpinned projects
                        ' keep the button's default brush.
                        uscPrjDetails.btnProjektPinned.BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)
                    End If

                    ' Usercontrol diesem TileViewItem zuweisen
                    radtivitmNew.Content = uscPrjDetails

                    ' EventHandler hinzufügen
                    AddHandler radtivitmNew.GotFocus, AddressOf Event_radtivitmNew_GotFocus

                    '-----------------------------------
                    ' Anzeige der Kopfzeile anpassen
                    uscPrjDetails.lblColHeaderBL.Content = My.Settings.ProjektColHeader1
                    ' Header captions come from settings. Their columns are shown or hidden below.
                    uscPrjDetails.lblColHeaderTL.Content = My.Settings.ProjektColHeader2

                    '-----------------------------------
                    ' Workaround für Standard-Projekt (Formatierung)
                    If dtoPrjData.PrjNr = "99999999" Then
                        ' The standard-projects tile hides its start time, the images, notes and
                        ' weather tabs, and the logbook, time-entry and pin buttons.
                        uscPrjDetails.raddtpPrjBeginn.Visibility = Visibility.Collapsed
                        ' The images tab is hidden.
                        uscPrjDetails.radtabitmBilder.Visibility = Visibility.Collapsed
                        ' The notes tab is hidden.
                        uscPrjDetails.radtabitmNotiz.Visibility = Visibility.Collapsed
                        ' The weather tab is hidden.
                        uscPrjDetails.radtabitmWetter.Visibility = Visibility.Collapsed
                        ' The logbook button is hidden.
                        uscPrjDetails.btnBautagebuch.Visibility = Visibility.Collapsed
                        ' The time-entry button is hidden.
                        uscPrjDetails.btnProjektStdErfassung.Visibility = Visibility.Collapsed
                        ' The pin button is hidden.
                        uscPrjDetails.btnProjektPinned.Visibility = Visibility.Collapsed

                        ' Workaround Spalte 1 (RubrikenHeader) für Standardprojekt (Breite anpassen)
                        uscPrjDetails.colStdPrjHeader.Width = New GridLength(80)
                        ' Both header columns are closed for this tile no matter what the
                        ' visibility settings say, and an 80 px column is used instead.
                        uscPrjDetails.colBLHeader.Width = New GridLength(0)
                        ' The second header column is closed as well.
                        uscPrjDetails.colTLHeader.Width = New GridLength(0)

                    Else
                        ' ColumnWidth nach Einstellungen anpassen...
                        If My.Settings.ProjektColHeader1Visible = False Then
                            ' 0 and 25 match the 25 px per column that the width calculation gives
                            ' back to the description when a header is hidden.
                            uscPrjDetails.colBLHeader.Width = New GridLength(0)
                        Else
                            ' 25 px when the first header column is visible.
                            uscPrjDetails.colBLHeader.Width = New GridLength(25)
                        End If
                        ' Same rule for the second header column.
                        If My.Settings.ProjektColHeader2Visible = False Then
                            ' Width 0 hides the second header column.
                            uscPrjDetails.colTLHeader.Width = New GridLength(0)
                        Else
                            ' 25 px when the second header column is visible.
                            uscPrjDetails.colTLHeader.Width = New GridLength(25)
                        End If
                    End If

                    ' Bauphasen beim Projekt einfügen... 
                    Dim lstBauphasen As List(Of String) = New List(Of String)

                    ' Collects distinct phase names in first-seen order. Positions with no
                    ' BZPGUID, or a GUID not found in AppSettings.Bauphasen, are skipped.
                    For Each dtoPrjPosData As DataObjectProjektPosition In dtoPrjData.ItemsSource
                        ' Positions without a phase GUID add nothing.
                        If String.IsNullOrEmpty(dtoPrjPosData.BZPGUID) = False Then
                            ' Finds the phase whose BZPGUID matches this position's.
                            Dim dtoBaupahsen As DataObjectBauphase = AppSettings.Bauphasen.Find(Function(f) f.BZPGUID = dtoPrjPosData.BZPGUID)
                            ' A GUID with no matching phase adds nothing.
                            If Not IsNothing(dtoBaupahsen) Then
                                ' Skips names already in the list, so each phase appears once.
                                If lstBauphasen.IndexOf(dtoBaupahsen.Bezeichnung) < 0 Then
                                    ' First occurrence of this phase name.
                                    lstBauphasen.Add(dtoBaupahsen.Bezeichnung)
                                End If
                            End If
                        End If
                    Next

                    ' Verf. Bauphasen aufbereiten
                    Dim strBauphasen As String = "Bauphasen: "
                    ' Example: phases A and B give "Bauphasen: A, B, " before the trailing ", " is
                    ' cut off.
                    If lstBauphasen.Count > 0 Then
                        ' Appends each name followed by ", ".
                        For Each item As String In lstBauphasen
                            ' The last name also gets ", ", which the Substring below removes.
                            strBauphasen = strBauphasen & item & ", "
                        Next
                        ' Cuts the last two characters, the trailing ", ".
                        strBauphasen = strBauphasen.Substring(0, strBauphasen.Length - 2)
                    Else
                        ' With no phases found, " keine" is appended to the prefix.
                        strBauphasen = strBauphasen & " keine"
                    End If
                    ' Verf. Bauphasen in TextBlock eintragen
                    uscPrjDetails.txbBauphasen.Text = strBauphasen


                    ' Textblock für FixTermin
                    ' Check ob FixTermin angegeben ist und Projekt kein Standard-Projekt, dann füllen
                    If dtoPrjData.PrjEndeFix.HasValue = True And dtoPrjData.PrjNr <> "99999999" Then
                        ' Example: a fixed end date of 5 March 2024 gives " Fixtermin: 05.03.24 ".
                        ' The standard-projects tile never shows it.
                        uscPrjDetails.txbFixTermin.Text = " Fixtermin: " & dtoPrjData.PrjEndeFix.Value.ToString("dd.MM.yy") & Space(1)
                    Else
                        ' Collapsed so an empty text block takes no space.
                        uscPrjDetails.txbFixTermin.Visibility = Visibility.Collapsed
                    End If

                    ' Tiles are added in the order set by SortForTagesplanung above.
                    radtivProjekte.Items.Add(radtivitmNew)

                    '#######################################################################################################
                    ' Diesen Code nutzen, wenn auf RadWindow.Notify mit Übergabe einer PrjNr reagiert werden soll
                    '#######################################################################################################
                ElseIf dtoPrjData.PrjNr = pstrPrjNr And dtoPrjData.Reparatur = pbolReparatur Then
                    ' Searches the existing tiles for the detail control of this project. The
                    ' work-order list tile holds a RadListBox and fails the type test.
                    For Each radtiveItem As RadTileViewItem In radtivProjekte.Items
                        ' Only project tiles hold a WinPlanerProjekt.
                        If TypeOf radtiveItem.Content Is WinPlanerProjekt Then
                            ' The tile's detail control for this project.
                            Dim ucPrjDetails As WinPlanerProjekt = CType(radtiveItem.Content, WinPlanerProjekt)
                            ' Both values must match, so a project and a repair with the same
                            ' number are kept apart.
                            If ucPrjDetails.Tag = pstrPrjNr And ucPrjDetails.Reparatur = pbolReparatur Then
                                ' Projektpositionen überschreiben
                                ' Alle Projektdaten sammeln
                                dtoPrjData.ItemsSource.ForEach(AddressOf Projektdaten)
                                ' Zuvor unsortierte Liste sortieren, um dann richtig zuordnen zu können
                                dtoPrjData.ItemsSource.Sort(AddressOf DataObjectProjektPosition.SortPositionTypName)
                                ' Positionsliste aktualisieren
                                ucPrjDetails.radlstProjekt.Items.Refresh()
                                ' Leaves only the tile search. The outer loop goes on through the
                                ' remaining projects.
                                Exit For
                            End If
                        End If
                    Next
                End If

            Next


            ' Arbeitsaufträge einsetzen (Gibt es keine, entfällt die Schleife)
            If String.IsNullOrEmpty(pstrPrjNr) AndAlso lstArbAufDataOfDay.Count > 0 Then

                ' TileViewItem erstellen und einsetzen
                Dim radtivitmAA As New Telerik.Windows.Controls.RadTileViewItem() With {
                        .Header = "Arbeitsaufträge",
                        .Tag = "DOKU_API",
                        .BorderThickness = New Thickness(1, 1, 1, 5),
                        .BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.LightGreen)
                    }

                ' ListBox erzeugen und einsetzen
                Dim radlstAAs As New Telerik.Windows.Controls.RadListBox

                ' Column header row. It is added as the first item of the list itself, not as a
                ' separate header.
                Dim grdHeader As New StackPanel With {.Orientation = Orientation.Horizontal}

                ' The 25, 80 and 45 px widths line up with each row's edit button, key label and
                ' Rubrik box below.
                Dim lblHeader As New Telerik.Windows.Controls.Label With {.Content = "", .Width = 25}
                ' Empty header above the edit buttons.
                grdHeader.Children.Add(lblHeader)
                ' 80 px, the width of each row's key label.
                Dim lblHeader2 As New Telerik.Windows.Controls.Label With {.Content = "Auftrag", .Width = 80}
                ' Caption above the key column.
                grdHeader.Children.Add(lblHeader2)
                ' 45 px, the width of each row's Rubrik box.
                Dim lblHeader3 As New Telerik.Windows.Controls.Label With {.Content = "Rubrik", .Width = 45}
                ' Caption above the Rubrik column.
                grdHeader.Children.Add(lblHeader3)
                ' Empty 35 px header cell.
                Dim lblHeader4 As New Telerik.Windows.Controls.Label With {.Content = "", .Width = 35}
                ' Spacer before the keyword caption.
                grdHeader.Children.Add(lblHeader4)
                ' Takes no fixed width.
                Dim lblHeader5 As New Telerik.Windows.Controls.Label With {.Content = "Schlagworte"}
                ' Last header cell.
                grdHeader.Children.Add(lblHeader5)
                ' Header row goes in before the work-order rows.
                radlstAAs.Items.Add(grdHeader)

                ' Arbeitsaufträge des Tages durchlaufen
                For Each daNew As ViewModels.ArbeitsauftragViewModel In lstArbAufDataOfDay

                    ' Projekt zu dieser PrjNr abrufen
                    Dim dtoPrj As DataObjectProjekt = Nothing
                    ' Both prefixes look up the project by the text after the first character,
                    ' and the prefix decides Reparatur. With any other prefix no project is
                    ' found and the row shows "(keine Mitarb.)".
                    If daNew.AuftragKey.StartsWith("P") = True Then
                        ' Example: "P1234" looks up PrjNr "1234" with Reparatur False.
                        dtoPrj = AppSettings.Projekte.Find(Function(f) f.PrjNr = daNew.AuftragKey.Substring(1) AndAlso f.Reparatur = False)
                    ElseIf daNew.AuftragKey.StartsWith("R") = True Then
                        ' Example: "R1234" looks up PrjNr "1234" with Reparatur True.
                        dtoPrj = AppSettings.Projekte.Find(Function(f) f.PrjNr = daNew.AuftragKey.Substring(1) AndAlso f.Reparatur = True)
                    End If

                    ' Mitarbeiterinfos für Tooltip holen
                    Dim strMA As String = "(keine Mitarb.)"
                    ' Text für Tooltip vorbereiten
                    Dim pthTooltipText As String = "Mitarbeiter: keine"

                    ' nur ausführen wenn das Projekt und seine Mitarbeiter abgerufen werden konnte
                    If Not IsNothing(dtoPrj) AndAlso Not IsNothing(dtoPrj.ItemsSource) Then

                        ' List.FindAll returns an empty list when nothing matches. A project with
                        ' no employee positions then gives "0 Mitarb." and a tooltip of just
                        ' "Mitarbeiter:".
                        Dim mitarbs As List(Of DataObjectProjektPosition) = dtoPrj.ItemsSource.FindAll(Function(f) f.Typ = Settings.PositionTyp.Mitarbeiter)
                        ' Holds the employee count shown in the row.
                        Dim zähler As Integer
                        ' Branch taken whenever FindAll returned a list.
                        If Not IsNothing(mitarbs) Then
                            ' Replaces the "keine" default; names follow on their own lines.
                            pthTooltipText = "Mitarbeiter:"
                            ' Count of employee positions on this project.
                            zähler = mitarbs.Count
                            ' Example: two employee positions give "2 Mitarb.".
                            strMA = zähler.ToString & " Mitarb."
                            ' One line per employee position.
                            For Each doMitarb As DataObjectProjektPosition In mitarbs
                                ' Each name goes on its own line under "Mitarbeiter:".
                                pthTooltipText = pthTooltipText & vbCrLf & doMitarb.Name
                            Next
                        Else
                            ' Appends " keine" to the tooltip text.
                            pthTooltipText = pthTooltipText & " keine"
                        End If

                    End If

                    ' Tooltiptext erstellen
                    Dim pthTooltip As String = String.Empty
                    ' Each document field is added only when present, one line each, and the
                    ' employee block always comes last.
                    If String.IsNullOrEmpty(daNew.Dokument.BearbStatus) = False Then pthTooltip = pthTooltip & "Status: " & daNew.Dokument.BearbStatus & vbCrLf
                    ' Creation date in dd.MM.yy form, only when set.
                    If daNew.Dokument.ErstelltAm.HasValue = True Then pthTooltip = pthTooltip & "Erstellt am: " & daNew.Dokument.ErstelltAm.Value.ToString("dd.MM.yy") & vbCrLf
                    ' Creator line, only when ErstelltDurch has text.
                    If String.IsNullOrEmpty(daNew.Dokument.ErstelltDurch) = False Then pthTooltip = pthTooltip & "Erstellt von: " & daNew.Dokument.ErstelltDurch & vbCrLf
                    ' The null-conditional keeps a work order without a Rubrik from failing here.
                    If String.IsNullOrEmpty(daNew.Rubrik?.Bezeichnung) = False Then pthTooltip = pthTooltip & "Rubrik: " & daNew.Rubrik.Bezeichnung & vbCrLf
                    ' The employee block always closes the tooltip.
                    pthTooltip = pthTooltip & pthTooltipText

                    ' The variable is reused for each row. The transparent background makes the
                    ' whole row area respond to the mouse, so the tooltip shows anywhere on it.
                    grdHeader = New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Stretch, .ToolTip = pthTooltip, .Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Transparent)}

                    ' Button zum Bearbeiten des Arbeitsauftrags
                    Dim btnEditArbAuf As New Telerik.Windows.Controls.RadButton With {.Height = 25, .Width = 25, .Tag = daNew.Dokument}
                    ' Each row's edit button goes to the same handler, which reads the document
                    ' from Tag.
                    AddHandler btnEditArbAuf.Click, AddressOf Event_radbtnEditArbAuf_Click

                    ' 16 px icon inside the 25 px button.
                    Dim objImage As New System.Windows.Controls.Image With {
                        .Height = 16,
                        .Width = 16
                    }
                    ' Relative pack URI of the edit icon in the WinPlaner assembly.
                    Dim strImageSource As String = "/WinPlaner;Component/Graphics/edit2_16.png"

                    ' Uniform scales the icon without distortion.
                    objImage.Stretch = Media.Stretch.Uniform
                    ' Loads the edit icon from the relative resource path.
                    objImage.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri(strImageSource, UriKind.Relative))
                    ' The icon is the button's only content.
                    btnEditArbAuf.Content = objImage

                    ' The edit button is the row's first cell.
                    grdHeader.Children.Add(btnEditArbAuf)

                    ' Shows the document's AuftragKey, 80 px wide, under the "Auftrag" header.
                    Dim lblHeader1 As New Telerik.Windows.Controls.Label With {.Content = daNew.Dokument.AuftragKey, .Width = 80}
                    ' Second cell of the row.
                    grdHeader.Children.Add(lblHeader1)

                    ' Rubrik badge: a 45 px box holding the short name, coloured below.
                    Dim bdAA As New Border() With {.Height = 20, .Width = 45, .CornerRadius = New CornerRadius(2), .BorderBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black), .BorderThickness = New Thickness(1)}
                    ' A work order without a Rubrik gets a white box with an empty label.
                    bdAA.Background = If(daNew.Rubrik?.FarbeBrush, Brushes.White)
                    ' Short name of the Rubrik, centred; empty when there is none.
                    bdAA.Child = New Telerik.Windows.Controls.Label() With {.Content = daNew.Rubrik?.KurzBezeichnung, .HorizontalAlignment = HorizontalAlignment.Center}
                    ' Third cell of the row.
                    grdHeader.Children.Add(bdAA)

                    ' Keywords of the document.
                    Dim lbltagZ As New Telerik.Windows.Controls.Label With {.Content = daNew.Dokument.Schlagworte}
                    ' Keywords label follows the badge.
                    grdHeader.Children.Add(lbltagZ)

                    ' The employee summary, in red, ends the row.
                    Dim lblHeader6 As New Telerik.Windows.Controls.Label With {.Content = strMA, .Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)}
                    ' Last cell of the row.
                    grdHeader.Children.Add(lblHeader6)

                    ' One list item per work order, in the order
                    ' GetDataArbeitsauftraegeTagesplanung returned them.
                    radlstAAs.Items.Add(grdHeader)

                Next

                ' The list box becomes the tile's content.
                radtivitmAA.Content = radlstAAs
                ' Added after all project tiles, so it is always the last tile.
                radtivProjekte.Items.Add(radtivitmAA)


            End If

            ' Positionsbezüge anpassen...
            DragDropActions.SetPositionenProjektBezüge()
            ' Runs in both modes, after the position lists have been re-sorted.
            DragDropActions.BerechneAuslastung()
            ' Counts every entry in AppSettings.Projekte, including work-order projects that got
            ' no tile.
            txbAnzProjekte.Text = "Projekte: " & AppSettings.Projekte.Count.ToString

        Catch ex As Exception
            ' Any error in building the tiles is shown in a message box instead of being passed on
            ' to the caller.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Nothing gives the window its default cursor back, whether or not an error occurred.
            Me.Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Closes the dropped work-order tile by doing a full rebuild, which no longer shows it.
    ''' </summary>
    Private Sub Event_radbtnArbAufClose_Click(sender As Object, e As RoutedEventArgs)

        Try

            ' A full rebuild with no project number.
            SetProjektDataIntoView()

        Catch ex As Exception
            ' Errors are shown in a message box.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try


    End Sub

    ''' <summary>
    ''' Reads the Dokument stored in the clicked button's Tag and hands it to EditArbAuf.
    ''' </summary>
    Private Sub Event_radbtnEditArbAuf_Click(sender As Object, e As RoutedEventArgs)

        Try

            ' The sender is the edit button, whose Tag was set to a Dokument.
            Dim dtoAArb As Dokumentenmanagement.API.Dokument = CType(CType(sender, FrameworkElement).Tag, Dokumentenmanagement.API.Dokument)

            ' Passes the document of the clicked row on for editing.
            EditArbAuf(dtoAArb)

        Catch ex As Exception
            ' Errors, including a failed cast, are shown in a message box.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Select Case True runs the branch whose button is the sender. Any other RadButton falls
    ''' through without switching.
    ''' </summary>
    Private Sub Event_radbtnSwitchView_Click(sender As Object, e As RoutedEventArgs)


        Try

            ' Senders that are not RadButtons are ignored.
            If TypeOf sender Is RadButton Then
                ' Compares the sender against each switch button in turn.
                Select Case True
                    ' The day-view button.
                    Case sender Is radbtnSwitchTag
                        ' Day view.
                        SwitchView(ViewPlanung.Tagesplan)
                    ' The project week-view button.
                    Case sender Is radbtnSwitchWocheProjekt
                        ' Week view grouped by project.
                        SwitchView(ViewPlanung.WochenplanProjekt)
                    ' The employee week-view button.
                    Case sender Is radbtnSwitchWocheMitarbeiter
                        ' Week view grouped by employee.
                        SwitchView(ViewPlanung.WochenplanMitarbeiter)
                End Select

            End If

        Catch ex As Exception
            ' Errors from SwitchView are shown in a message box.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
