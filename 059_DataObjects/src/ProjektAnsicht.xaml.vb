' Shows the day plan's projects from the shared AppSettings.Projekte list as tiles in a Telerik
' tile view, each tile holding a compact ProjektTileViewItem, plus one extra tile listing the
' day's work orders. SetProjektDataIntoView either rebuilds every tile from that list or, given a
' project number and repair flag, only rebinds that project's position grid. Callers here change
' AppSettings.Projekte or the database first and then call it, because tiles are not updated in
' place otherwise. Drops and position events are handed to DragDropActions with this control
' passed in, and a maximized tile swaps in a full WinPlanerProjekt view. The toolbar buttons find
' their tile through _ProjektGUID, which only a tile's GotFocus sets.
Imports CommonPlanBZP
Imports Common
Imports Common.VB.Dialogs
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.Controls.Navigation
Imports PlanData
Imports DataObjects
Imports System.ComponentModel

Public Class ProjektAnsicht

    ''' <summary>
    ''' Main window cast to Main, used to reach controls that live outside this view: the projects
    ''' grid, the row height slider and the project count text. The cast throws if the application's
    ''' main window is of another type.
    ''' </summary>
    Private ReadOnly Property MainWindow() As Main
        Get
            Return CType(Application.Current.MainWindow, Main)
        End Get
    End Property

    ''' <summary>
    ''' Random key of the most recently focused tile, copied from its Tag. Every full rebuild
    ''' assigns new keys, so after a rebuild the stored value matches no tile until another tile
    ''' receives focus. Until then the edit, delete, Bautagebuch and pin buttons find nothing and do
    ''' nothing.
    ''' </summary>
    Private _ProjektGUID As String = String.Empty

#Region "Initialize..."

    'Dokukmente und User für den 1. Load initialisieren ...

    Private Sub InitControls()
        ' Runs on each Loaded event; the only work done here is registering the drop handlers.
        Try
            'Projekt des Tages

            'Controls werden befüllt
            AddDragDropHandler()            'Events für Drag and Drop initialisieren...

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Drag and Drop no VM..."
    Private Sub AddDragDropHandler()

        Try

            ' Both the main window's project grid and this tile view route drops to OnDrop, but
            ' OnDrop only acts when the sender is a RadTileView, so drops arriving with any other
            ' sender type are ignored.
            DragDropManager.AddDropHandler(MainWindow.radgrdProjekte, AddressOf OnDrop)

            DragDropManager.AddDropHandler(radtivProjekte, AddressOf OnDrop)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub OnDrop(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragEventArgs)

        Try
            ' The dragged object is read from the payload under the "DragData" format; its type
            ' decides whether a normal project or the standard-project tile is added.
            Dim data As Object = DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")

            If TypeOf sender Is RadTileView Then

                If TypeOf data Is DataObjectProjekt Then                  'Daten sind zur Planung bereitgestellte Projekte

                    'Pos in Projekt einfügen

                    Dim fctDO As DataObjectProjekt = DirectCast(data, DataObjectProjekt)

                    'prüfen, ob das ausgesuchte Projekt schon in der Tagesplanung aufgefüht ist...

                    Dim dobjDOPrj As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjectProjekt) (fc.PrjNr = fctDO.PrjNr And fc.Reparatur = fctDO.Reparatur))
                    ' A project is identified by its number together with the repair flag, so the
                    ' same number can appear once as project and once as repair; dropping a pair
                    ' that is already listed adds nothing.
                    If IsNothing(dobjDOPrj) Then

                        ProjektAddNew(True, fctDO.PrjNr, fctDO.Reparatur)

                    End If

                ElseIf TypeOf data Is DataObjectProjektStandard Then       'Daten sind standardprojekte

                    'Standardprojekt der Tagesplanung zufügen

                    Dim fctDO As DataObjectProjektStandard = DirectCast(data, DataObjectProjektStandard)

                    ' All standard projects share one tile under the number "99999999". Whichever
                    ' standard project is dropped, the entry is created only when that number is
                    ' not yet in the list, and always with repair flag False.
                    Dim objStdDOPrj As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjectProjekt) (fc.PrjNr = "99999999"))

                    If IsNothing(objStdDOPrj) Then
                        ProjektAddNew(True, "99999999", False)

                    End If

                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Works in two modes. Called without a project number, it clears the tile view, sizes columns
    ''' and rows, sorts AppSettings.Projekte and builds one tile per project plus the work-order
    ''' tile. Called with a number and repair flag, it leaves layout and tiles alone and only
    ''' re-sorts and rebinds the positions grid of the matching tile. Both modes end by updating the
    ''' project count, and the wait cursor is reset on success and in the catch block.
    ''' </summary>
    Public Sub SetProjektDataIntoView(Optional pstrPrjNr As String = Nothing, Optional pbolReparatur As Boolean = False)

        Dim objMargin As System.Windows.Thickness
        Dim objBrushColorTileViewItem As SolidColorBrush

        Try

            Me.Cursor = Cursors.Wait

            'Prüfen, ob Arbeitsaufträge in der Tagesplanung anzuzeigen sind...
            Dim dobjArbeitsauftraege = ProjektData.GetDataArbeitsauftraegeTagesplanung(AppSettings.SelectedDate, False)

            '20250423
            grdContentProjekte.UpdateLayout()
            ' Layout is forced just before this so ActualWidth reflects the current size rather
            ' than a value from before the last resize.
            Dim dblWidth As Double = grdContentProjekte.ActualWidth

            ' Row height is derived from the main window's tile view height, whereas the width
            ' comes from this control's content grid.
            Dim dblHeight As Double = MainWindow.radtivProjekte.ActualHeight

            ' Nothing means full rebuild; any other value, including an empty string, skips the
            ' clearing and sizing block.
            If IsNothing(pstrPrjNr) Then

                'Liste löschen
                radtivProjekte.Items.Clear()

                'Spaltenanzahl bestimmen; je nach Breite des Prj.Tileviewitems...

                Dim intColumnCount As Integer
                ' Assigning the Double quotient to an Integer rounds to the nearest whole number.
                ' For example, a width of 1600 with a setting of 580 gives 2.76 and so 3 columns.
                intColumnCount = dblWidth / My.Settings.ProjektWidthKomfort     'z.B.580 = Small, 770 = Large

                ' Work-order projects are left out of the count because, as the loop below shows,
                ' only the one just dropped gets a tile; the work-order tile and a dropped work
                ' order each add one below.
                Dim intCountProjekte As Integer = AppSettings.Projekte.FindAll(Function(f) f.Arbeitsauftrag = False).Count

                If dobjArbeitsauftraege.Count > 0 Then

                    intCountProjekte += 1

                End If

                If Not IsNothing(Main.DroppedArbAuftrag) Then

                    ' Keys are built as "R" or "P" followed by the project number, depending on
                    ' the repair flag; repair project 1234, for example, gives "R1234". A column
                    ' is reserved only when the dropped key matches a work-order project in the
                    ' list.
                    If AppSettings.Projekte.Any(Function(f) f.Arbeitsauftrag = True AndAlso
                                                String.Equals(If(f.Reparatur = True, "R" & f.PrjNr, "P" & f.PrjNr), Main.DroppedArbAuftrag)) Then
                        intCountProjekte += 1

                    End If

                End If

                ' Columns never exceed the tiles to show: room for 3 columns but only 2 tiles
                ' gives 2 columns. No tiles gives 0, which the next line raises to 1 so the width
                ' division below cannot divide by zero.
                If intColumnCount > intCountProjekte Then intColumnCount = intCountProjekte

                If intColumnCount = 0 Then intColumnCount = 1

                ' Each column takes an equal share with 1% slack, for example 1600 / 3 * 0.99 =
                ' 528.
                radtivProjekte.ColumnWidth = New System.Windows.GridLength(dblWidth / intColumnCount * 0.99)

                radtivProjekte.ColumnsCount = intColumnCount

                'Zeilenhöhe bestimmen. wenn Zeilenhöhe keine 2 Projekte pro Spalte ermöglicht, dann Zeilenanzahl herauf setzen...
                Dim dblWidthPrj As Double = 0
                ' Rows needed are the project count over the column count, rounded up when above 1
                ' and fractional. For example, 5 projects in 3 columns gives 1.67 and so 2 rows,
                ' while an empty list uses 1. This uses the total count, including work-order
                ' projects.
                If AppSettings.Projekte.Count = 0 Then
                    dblWidthPrj = 1
                Else
                    dblWidthPrj = AppSettings.Projekte.Count / intColumnCount
                    If dblWidthPrj > 1 AndAlso dblWidthPrj Mod 1 > 0 Then dblWidthPrj = Fix(dblWidthPrj) + 1

                End If

                ' Available height is split over the rows; 900 over 2 rows, for example, gives
                ' 450, which the next line raises to ProjektHeightKomfort if it is smaller.
                Dim dblHeightProjekt As Double = dblHeight / dblWidthPrj

                If dblHeightProjekt < My.Settings.ProjektHeightKomfort Then dblHeightProjekt = My.Settings.ProjektHeightKomfort

                ' The same height is then copied into the main window's row height slider as a
                ' whole number.
                radtivProjekte.RowHeight = New GridLength(dblHeightProjekt)

                'Berechnete Zeilenhöhe in den Slider der Zeilenhöhe einsetzen
                MainWindow.radsldRowHeightTileView.Value = CType(dblHeightProjekt, Integer)

            End If

            'Liste sortieren
            AppSettings.Projekte.Sort(New Comparison(Of DataObjectProjekt)(AddressOf DataObjectProjekt.SortForTagesplanung))


            'Tilevews mit Projekten in Arbeit auf Item checken...
            For Each fctPrj As DataObjectProjekt In AppSettings.Projekte

                ' In full mode every project is considered for a tile; in single mode only the
                ' entry matching both number and repair flag is handled.
                If IsNothing(pstrPrjNr) Then

                    'Prüfen, ob ein Standardprojekt vorliegt ...
                    Dim bolShowReparaturen As Boolean
                    Dim bolPositionTypVisibility As Boolean

                    ' The standard-project tile gets a red 2-pixel border and shows the
                    ' project-name column instead of the hours column. Other tiles get a
                    ' transparent border and the opposite columns.
                    If fctPrj.PrjNr = "99999999" Then

                        objBrushColorTileViewItem = New SolidColorBrush(Colors.Red)
                        objMargin = New Thickness(2)

                        bolShowReparaturen = False
                        bolPositionTypVisibility = True

                    Else

                        objBrushColorTileViewItem = New SolidColorBrush(Colors.Transparent)
                        objMargin = New Thickness(0)

                        bolShowReparaturen = True
                        bolPositionTypVisibility = False

                        'Prüfen ob Projekt ein Arbeitsauftrag ist. Wenn ja, nur den gedroppten Arbeitsauftrag suchen, andere ignorieren...
                        If fctPrj.Arbeitsauftrag Then

                            ' Work-order projects get a tile only when their key equals
                            ' Main.DroppedArbAuftrag. The key is cleared right after the first
                            ' match, so the next full rebuild skips every work-order project. This
                            ' is how the header close button, or a return to all-restored tiles,
                            ' removes that tile again.
                            Dim strArbAuftragKey As String = If(fctPrj.Reparatur = True, "R" & fctPrj.PrjNr, "P" & fctPrj.PrjNr)

                            If Not (Not IsNothing(Main.DroppedArbAuftrag) And String.Equals(Main.DroppedArbAuftrag, strArbAuftragKey)) Then Continue For

                            Main.DroppedArbAuftrag = Nothing

                        End If

                    End If

                    ' Header template comes from the content grid's resources. The tile's Header
                    ' is the DataObjectProjekt itself, so the template and Event_stpHeader_Loaded
                    ' see it as DataContext.
                    Dim trplt As DataTemplate = DirectCast(grdContentProjekte.Resources("TileViewItemHeaderTemplate"), DataTemplate)

                    'Eindeutigen Key finden, dieser wird im Tag.Property des RadTileViewItem abgelegt...
                    Dim strKey As String = Guid.NewGuid.ToString
                    ' Create the stack panel
                    Dim stackPanel As StackPanel = New StackPanel() With {
                        .Orientation = Orientation.Horizontal
                        }

                    ' Set children of stack panel
                    Dim items As UIElementCollection = stackPanel.Children
                    items.Add(New Telerik.Windows.Controls.Label() With {.Content = fctPrj.Header, .HorizontalAlignment = HorizontalAlignment.Left})

                    'Neues TileViewitem erzeugen...
                    Dim radtivitmProjekt As New RadTileViewItem With {
                            .Header = fctPrj,
                             .BorderThickness = objMargin,
                                .BorderBrush = objBrushColorTileViewItem,
                            .AllowDrop = True,
                      .HeaderTemplate = trplt,
                        .Tag = strKey
                }

                    ' Per-tile focus handler; it stores the tile's Tag key, which the toolbar
                    ' buttons use to find the tile.
                    AddHandler radtivitmProjekt.GotFocus, AddressOf Event_radtivitmProjekt_GotFocus

                    ' Manual change mode means the switch between small and large content is
                    ' driven by Event_RadTileView_TileStateChanged, not by the control's size.
                    Dim radflcProjekt As New RadFluidContentControl With {
                            .ContentChangeMode = ContentChangeMode.Manual,
                            .AllowDrop = True
                            }

                    'Standardprojekte können Reparaturen einschließen...
                    Dim uscProjekt As New ProjektTileViewItem With {
                            .Tag = fctPrj.PrjNr,
                          .Reparatur = fctPrj.Reparatur
                    }
                    ' Tag carries the project number and Reparatur carries the flag;
                    ' GetPrjNrAndReparaturFromTileViewItem reads both back to identify the tile's
                    ' list entry.
                    uscProjekt.txtInfotext.Text = fctPrj.ZusatzInfoboard
                    uscProjekt.radgrdProjekt.ItemsSource = fctPrj.ItemsSource

                    ' The hours column is shown for normal projects and the name column for the
                    ' standard tile.
                    uscProjekt.radgrdcolStundenHHMM.IsVisible = bolShowReparaturen
                    uscProjekt.radgrdcolStdPrjBezeichnung.IsVisible = bolPositionTypVisibility
                    uscProjekt.Reparatur = fctPrj.Reparatur

                    ' Only SmallContent is set here; LargeContent is filled when the tile is
                    ' maximized.
                    radflcProjekt.SmallContent = uscProjekt

                    radtivitmProjekt.Content = radflcProjekt

                    'Projekt an die Tileview anflanschen
                    radtivProjekte.Items.Add(radtivitmProjekt)

                ElseIf fctPrj.PrjNr = pstrPrjNr And fctPrj.Reparatur = pbolReparatur Then

                    'neue Pos. einzeln Auffüllen
                    For Each fctitm As RadTileViewItem In radtivProjekte.Items

                        ' Skips tiles that are not project tiles, such as the work-order tile,
                        ' whose content is a list box.
                        If Not TypeOf fctitm.Content Is RadFluidContentControl Then Continue For

                        Dim radflcPrj As RadFluidContentControl = CType(fctitm.Content, RadFluidContentControl)

                        If Not TypeOf radflcPrj.SmallContent Is ProjektTileViewItem Then Continue For

                        Dim uscPrj As ProjektTileViewItem = CType(radflcPrj.SmallContent, ProjektTileViewItem)

                        ' Tiles are matched by the number stored in Tag plus the repair flag, the
                        ' same pair that identifies list entries.
                        If CType(uscPrj.Tag, String) = pstrPrjNr And uscPrj.Reparatur = pbolReparatur Then

                            Dim radgrdPrjPos As RadGridView = CType(radflcPrj.SmallContent, ProjektTileViewItem).radgrdProjekt

                            ' Positions are re-sorted before binding. Rebind makes the grid reread
                            ' the list after positions were added, moved or removed.
                            fctPrj.ItemsSource.Sort(
                                  New Comparison(Of DataObjectProjektPosition)(AddressOf DataObjectProjektPosition.SortPositionTypName))
                            radgrdPrjPos.ItemsSource = fctPrj.ItemsSource
                            radgrdPrjPos.Rebind()

                            Exit For

                        End If

                    Next

                End If

            Next fctPrj

            ' The work-order tile is appended only in full mode and only when the day has work
            ' orders, so it always comes after all project tiles.
            If String.IsNullOrEmpty(pstrPrjNr) AndAlso dobjArbeitsauftraege.Count > 0 Then

                'hier kommt der Projekte.Arbeitsaufträge Block hin
                Dim radtivitmArbeitsauftraege As New RadTileViewItem With {
                        .Header = "Arbeitsaufträge",
                          .Tag = "DOKU_API",
                            .BorderThickness = New Thickness(1, 1, 1, 5),
                        .BorderBrush = New SolidColorBrush(Colors.LightGreen)
                    }

                ' The list's first row is a static header whose label widths (25, 80, 45) line up
                ' with the button, key and Rubrik columns of each row added below.
                Dim radlstitmArbeitsauftraege = New RadListBox()
                Dim stckpnlItem As StackPanel = New StackPanel() With {.Orientation = Orientation.Horizontal
                    }
                stckpnlItem.Children.Add(New Telerik.Windows.Controls.Label With {.Content = "", .Width = 25})
                stckpnlItem.Children.Add(New Telerik.Windows.Controls.Label With {.Content = "Auftrag", .Width = 80})
                stckpnlItem.Children.Add(New Telerik.Windows.Controls.Label With {.Content = "Rubrik", .Width = 45})
                stckpnlItem.Children.Add(New Telerik.Windows.Controls.Label With {.Content = "Schlagworte"})
                radlstitmArbeitsauftraege.Items.Add(stckpnlItem)

                For Each fctArbeitsauftrag In dobjArbeitsauftraege

                    Dim objPrj As DataObjectProjekt = Nothing
                    ' The key's first letter selects the repair flag and the rest is the project
                    ' number; "P1234", for example, looks up project 1234 with Reparatur False. A
                    ' key with any other first letter leaves objPrj empty, so the row shows no
                    ' staff.
                    If fctArbeitsauftrag.AuftragKey.StartsWith("P") Then
                        objPrj = AppSettings.Projekte.Find(Function(f) f.PrjNr = fctArbeitsauftrag.AuftragKey.Substring(1) And f.Reparatur = False)
                    ElseIf fctArbeitsauftrag.AuftragKey.StartsWith("R") Then
                        objPrj = AppSettings.Projekte.Find(Function(f) f.PrjNr = fctArbeitsauftrag.AuftragKey.Substring(1) And f.Reparatur = True)
                    End If

                    ' These default texts stay when no matching project or no position list
                    ' exists.
                    Dim strMemberCount As String = "(keine Mitarb.)"
                    Dim strMemberName As String = "Mitarbeiter: keine"
                    If Not IsNothing(objPrj) AndAlso Not IsNothing(objPrj.ItemsSource) Then
                        ' Staff are the positions typed Mitarbeiter. Their count goes into the red
                        ' row label, and their names, one per line, go into the tooltip.
                        Dim lstMembers As List(Of DataObjectProjektPosition) = objPrj.ItemsSource.FindAll(Function(f) f.Typ = Settings.PositionTyp.Mitarbeiter)
                        If Not IsNothing(lstMembers) Then

                            strMemberName = "Mitarbeiter:"
                            strMemberCount = lstMembers.Count.ToString & " Mitarb."

                            For Each fctMember In lstMembers

                                strMemberName &= vbCrLf & fctMember.Name

                            Next

                        Else

                            strMemberName &= " keine"

                        End If

                    End If

                    Dim strToolTip As String = String.Empty
                    ' The tooltip lists only the document fields that are set, each on its own
                    ' line, followed by the staff text.
                    If Not String.IsNullOrEmpty(fctArbeitsauftrag.Dokument.BearbStatus) Then strToolTip &= "Status: " & fctArbeitsauftrag.Dokument.BearbStatus & vbCrLf
                    If fctArbeitsauftrag.Dokument.ErstelltAm IsNot Nothing Then strToolTip &= "Erstellt am: " & fctArbeitsauftrag.Dokument.ErstelltAm.Value.ToString("dd.MM.yy") & vbCrLf
                    If Not String.IsNullOrEmpty(fctArbeitsauftrag.Dokument.ErstelltDurch) Then strToolTip &= "Erstellt von: " & fctArbeitsauftrag.Dokument.ErstelltDurch & vbCrLf
                    If Not String.IsNullOrEmpty(fctArbeitsauftrag.Rubrik?.Bezeichnung) Then strToolTip &= "Rubrik: " & fctArbeitsauftrag.Rubrik.Bezeichnung & vbCrLf
                    strToolTip &= strMemberName

                    Dim stckpnlItem2 As StackPanel = New StackPanel() With {.Orientation = Orientation.Horizontal,
                            .HorizontalAlignment = HorizontalAlignment.Stretch,
                            .ToolTip = strToolTip,
                        .Background = New SolidColorBrush(Colors.Transparent)
                    }
                    ' The button's Tag holds the work-order document, which
                    ' Event_radbtnEditArbAuf_Click passes to the main window for editing.
                    Dim radbtnEdit As New RadButton With {
                             .Height = 25,
                            .Width = 25,
                            .Tag = fctArbeitsauftrag.Dokument
                    }
                    AddHandler radbtnEdit.Click, AddressOf Event_radbtnEditArbAuf_Click
                    Dim imgEdit = New System.Windows.Controls.Image()
                    imgEdit.Height = 16
                    imgEdit.Width = 16
                    Dim imgEditpath As String = "/WinPlaner;Component/Graphics/edit2_16.png"
                    imgEdit.Stretch = Stretch.Uniform
                    ' Relative pack path to an image resource in the WinPlaner assembly.
                    imgEdit.Source = New BitmapImage(New Uri(imgEditpath, UriKind.Relative))
                    radbtnEdit.Content = imgEdit

                    stckpnlItem2.Children.Add(radbtnEdit)
                    stckpnlItem2.Children.Add(New Telerik.Windows.Controls.Label With {.Content = fctArbeitsauftrag.Dokument.AuftragKey, .Width = 80})

                    Dim brdRubrik As New Border() With {
                        .Height = 20,
                        .Width = 45,
                        .CornerRadius = New CornerRadius(2),
                        .BorderBrush = New SolidColorBrush(Colors.Black),
                        .BorderThickness = New Thickness() With {.Bottom = 1, .Left = 1, .Right = 1, .Top = 1}
                    }

                    ' The Rubrik badge uses the rubric's colour brush, or white when there is no
                    ' rubric or no brush; without a rubric the badge label is also empty.
                    brdRubrik.Background = If(fctArbeitsauftrag.Rubrik?.FarbeBrush, Brushes.White)
                    brdRubrik.Child = New Telerik.Windows.Controls.Label With {.Content = fctArbeitsauftrag.Rubrik?.KurzBezeichnung, .HorizontalAlignment = HorizontalAlignment.Center}
                    stckpnlItem2.Children.Add(brdRubrik)

                    stckpnlItem2.Children.Add(New Telerik.Windows.Controls.Label With {.Content = fctArbeitsauftrag.Dokument.Schlagworte})
                    stckpnlItem2.Children.Add(New Telerik.Windows.Controls.Label With {.Content = strMemberCount, .Foreground = New SolidColorBrush(Colors.Red)})
                    radlstitmArbeitsauftraege.Items.Add(stckpnlItem2)

                Next

                radtivitmArbeitsauftraege.Content = radlstitmArbeitsauftraege
                radtivProjekte.Items.Add(radtivitmArbeitsauftraege)

            End If

            'Positionsbezüge updaten
            DragDropActions.SetPositionenProjektBezüge()
            'Im Main Regiepanel anzeigen...
            DragDropActions.BerechneAuslastung()

            ' Counts every entry in AppSettings.Projekte, including work-order projects that have
            ' no tile.
            MainWindow.txbAnzProjekte.Text = "Projekte: " & AppSettings.Projekte.Count.ToString

            Me.Cursor = Nothing

        Catch ex As Exception
            Me.Cursor = Nothing
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    'Witzigerweise braucht der Tileviewitem das Event von innen...
    Public Sub New()

        ' Set before InitializeComponent, so the legacy drag mode is already in place when the
        ' XAML controls are created.
        Telerik.Windows.Controls.DragDrop.RadDragAndDropManager.ExecutionMode = Telerik.Windows.Controls.DragDrop.DragExecutionMode.Legacy

        'Controls initialisieren
        InitializeComponent()

        Try

            'Drag and Drop...
            Telerik.Windows.Controls.DragDrop.RadDragAndDropManager.EnableNativeDrag = True

            ' AddHandler on the type name subscribes to shared events of ProjektTileViewItem. Each
            ' ProjektAnsicht instance therefore receives position add, move and delete events from
            ' any tile and hands them to DragDropActions.
            AddHandler ProjektTileViewItem.PositionAddNew, AddressOf ProjektPositionAddNew
            AddHandler ProjektTileViewItem.PositionMove, AddressOf ProjektPositionMove
            AddHandler ProjektTileViewItem.PositionDelete, AddressOf ProjektPositionDelete

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

#Region "Events ..."

    ''' <summary>
    ''' Event-shaped overload that expects the sender to be the DataObjectProjekt to add; any other
    ''' sender makes the cast throw into the catch block.
    ''' </summary>
    Private Sub ProjektAddNew(pSource As Object, e As EventArgs)
        Try

            Dim dobjPrj As DataObjectProjekt = CType(pSource, DataObjectProjekt)

            ProjektAddNew(True, dobjPrj.PrjNr, dobjPrj.Reparatur)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub ProjektAddNew(pbolAddNew As Boolean, pstrPrjNr As String, pbolReparatur As Boolean)
        ' This view, the add flag, number, repair flag and a fixed True are passed on to
        ' DragDropActions, which performs the actual add.
        DragDropActions.ProjektAddNew(Me, pbolAddNew, pstrPrjNr, pbolReparatur, True)
    End Sub

    Private Sub ProjektPositionAddNew(pSource As Object, e As EventArgs)
        DragDropActions.ProjektPositionAddNew(Me, pSource, e)
    End Sub

    Private Sub ProjektPositionDelete(pGUID As Object, e As EventArgs)
        DragDropActions.ProjektPositionDelete(Me, pGUID, e)
    End Sub
    Private Sub ProjektPositionMove(pSource As Object, e As EventArgs)
        DragDropActions.ProjektPositionMove(Me, pSource, e)
    End Sub

    ''' <summary>
    ''' The event's Source is the tile whose state changed. Any old large content is dropped first.
    ''' A maximized tile then gets a full WinPlanerProjekt filled by LinkProjectIntoLargeContent and
    ''' is outlined as selected, while minimized or restored tiles fall back to the small view.
    ''' </summary>
    Private Sub Event_RadTileView_TileStateChanged(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)

        'Neue Tabs mit Links erzeugen...
        Try

            Dim radtivitmProjekt As RadTileViewItem = TryCast(e.Source, RadTileViewItem)
            If Not radtivitmProjekt Is Nothing Then

                Dim radflcPrj As RadFluidContentControl = TryCast(radtivitmProjekt.Content, RadFluidContentControl)

                If IsNothing(radflcPrj) Then Exit Sub

                If Not IsNothing(radflcPrj.LargeContent) Then radflcPrj.LargeContent = Nothing

                Dim intState As TileViewItemState

                If Not radflcPrj Is Nothing Then

                    intState = radtivitmProjekt.TileState

                    Select Case intState

                        Case TileViewItemState.Maximized

                            radflcPrj.State = Telerik.Windows.Controls.FluidContentControlState.Large
                            ' This empty view stays only if LinkProjectIntoLargeContent finds no
                            ' list entry; otherwise it is replaced by the filled one.
                            radflcPrj.LargeContent = New WinPlanerProjekt

                            Dim strPrjNr As String = String.Empty
                            Dim bolReparatur As Boolean = False

                            GetPrjNrAndReparaturFromTileViewItem(radtivitmProjekt, strPrjNr, bolReparatur)

                            ' The standard tile is always looked up with repair flag False,
                            ' matching how OnDrop creates it.
                            If strPrjNr = "99999999" Then
                                LinkProjectIntoLargeContent(strPrjNr, False, radtivitmProjekt)

                            Else
                                LinkProjectIntoLargeContent(strPrjNr, bolReparatur, radtivitmProjekt)

                            End If

                            BorderlineProjekt(strPrjNr, bolReparatur)

                        Case TileViewItemState.Minimized, TileViewItemState.Restored

                            radflcPrj.State = Telerik.Windows.Controls.FluidContentControlState.Small
                            radflcPrj.LargeContent = Nothing

                    End Select
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the full project view for the tile's list entry and does nothing when number and flag
    ''' match no entry. It fills positions, notes and info text, sets the column headers from
    ''' settings, lists the distinct construction phases of the positions and shows a fixed end date
    ''' when there is one.
    ''' </summary>
    Private Sub LinkProjectIntoLargeContent(pstrPrjNr As String, pbolReparatur As Boolean, pradtivitm As Telerik.Windows.Controls.RadTileViewItem)

        Try

            Dim objPrj As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjectProjekt) (fc.PrjNr = pstrPrjNr And fc.Reparatur = pbolReparatur))

            If IsNothing(objPrj) = False Then

                Dim uscPrj As New WinPlanerProjekt

                'Standardprojekt normieren...
                If objPrj.PrjNr = "99999999" Then
                    ' The standard tile gets a fixed title and a light coral list border, and
                    ' later has its pictures, notes and weather tabs hidden.
                    uscPrj.txbProjektPro.Text = "Standardprojekte"
                    uscPrj.radlstProjekt.BorderBrush = New SolidColorBrush(Colors.LightCoral)
                End If

                uscPrj.Name = "WinPlanerProjekt"

                uscPrj.Tag = objPrj.PrjNr
                uscPrj.Reparatur = objPrj.Reparatur

                'Positionen zufügen
                objPrj.ItemsSource.Sort(New Comparison(Of DataObjectProjektPosition)(AddressOf DataObjectProjektPosition.SortPositionTypName))
                ' Positions were sorted in place just before binding, so the order of the shared
                ' list changes as well.
                uscPrj.radlstProjekt.ItemsSource = objPrj.ItemsSource

                'Infoboard füllen...
                uscPrj.txtNotizen.Text = objPrj.Notizen
                uscPrj.txtInfotext.Text = objPrj.ZusatzInfoboard

                'Aufhängen...
                Dim radflcontrl As Telerik.Windows.Controls.RadFluidContentControl = TryCast(pradtivitm.Content, Telerik.Windows.Controls.RadFluidContentControl)
                ' The large content is attached only when the tile holds a fluid content control;
                ' otherwise the built view is discarded.
                If TypeOf (radflcontrl) Is Telerik.Windows.Controls.RadFluidContentControl Then

                    radflcontrl.LargeContent = uscPrj

                    'Spaltenbezeichnung anpassen...
                    uscPrj.lblColHeaderBL.Content = My.Settings.ProjektColHeader1
                    uscPrj.lblColHeaderTL.Content = My.Settings.ProjektColHeader2

                    'Bilder und Dateien verstecken, wenn Standardprojekt...
                    If objPrj.PrjNr = "99999999" Then
                        uscPrj.radtabitmBilder.Visibility = Visibility.Collapsed
                        uscPrj.radtabitmNotiz.Visibility = Visibility.Collapsed
                        uscPrj.radtabitmWetter.Visibility = Visibility.Collapsed
                    End If

                    'Bauphasen ermitteln, wenn es welche gibt...
                    'Berechneten Fixtermin im Heading und den Footer anzeigen...
                    Dim lstBauphase As New List(Of String)

                    ' Positions with a BZPGUID are matched to AppSettings.Bauphasen, and each
                    ' phase name is added once, in order of first appearance.
                    For Each fctPrjPos In objPrj.ItemsSource
                        If String.IsNullOrEmpty(fctPrjPos.BZPGUID) = False Then
                            Dim objBauphase As DataObjectBauphase = AppSettings.Bauphasen.Find(Function(fc As DataObjectBauphase) (fc.BZPGUID = fctPrjPos.BZPGUID))
                            If IsNothing(objBauphase) = False Then
                                If lstBauphase.IndexOf(objBauphase.Bezeichnung) < 0 Then
                                    lstBauphase.Add(objBauphase.Bezeichnung)
                                End If
                            End If
                        End If
                    Next

                    Dim strText As String = "Bauphasen: "

                    If lstBauphase.Count > 0 Then
                        For Each fctstr As String In lstBauphase
                            strText &= fctstr & ", "
                        Next
                        ' Removes the final ", ", so "Bauphasen: A, B, " becomes "Bauphasen: A,
                        ' B".
                        strText = strText.Substring(0, strText.Length - 2)
                    Else
                        strText &= " keine"
                    End If

                    uscPrj.txbBauphasen.Text = strText
                    'sichtbarmachen...
                    If objPrj.PrjEndeFix.HasValue And objPrj.PrjNr <> "99999999" Then
                        ' The date is shown as dd.MM.yy only for non-standard projects with a
                        ' fixed end; otherwise the text block is collapsed.
                        uscPrj.txbFixTermin.Text = " Fixtermin: " & objPrj.PrjEndeFix.Value.ToString("dd.MM.yy") & Space(1)
                    Else
                        uscPrj.txbFixTermin.Visibility = Visibility.Collapsed
                    End If

                End If

            End If


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)


        End Try

    End Sub

    ''' <summary>
    ''' Outlines the tile matching number and flag in navy at 2 px, and all other project tiles in
    ''' light gray at 1 px. The standard tile is skipped, so it keeps the red border it was built
    ''' with. The work-order tile yields an empty number, so it is outlined gray unless the selected
    ''' number is also empty.
    ''' </summary>
    Sub BorderlineProjekt(pstrPrjNr As String, pbolReparatur As Boolean)

        Try

            'Rahmenfarbe des selektierten Projekts ändern...
            For Each fctitm As Telerik.Windows.Controls.RadTileViewItem In radtivProjekte.Items

                Dim radtivitmPrj As Telerik.Windows.Controls.RadTileViewItem = CType(fctitm, Telerik.Windows.Controls.RadTileViewItem)

                Dim bolReparatur As Boolean = False
                Dim strPrjNr As String = String.Empty

                GetPrjNrAndReparaturFromTileViewItem(radtivitmPrj, strPrjNr, bolReparatur)

                If Not (strPrjNr = "99999999") Then

                    If pstrPrjNr = strPrjNr And pbolReparatur = bolReparatur Then
                        radtivitmPrj.BorderBrush = New SolidColorBrush(Colors.Navy)
                        radtivitmPrj.BorderThickness = New Thickness(2)

                    Else
                        radtivitmPrj.BorderBrush = New SolidColorBrush(Colors.LightGray)
                        radtivitmPrj.BorderThickness = New Thickness(1)

                    End If

                End If

                radtivitmPrj = Nothing

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Handles both the tile view's own GotFocus and each tile's added handler; only calls whose
    ''' sender is a tile pass the type check. It stores the tile key, passes number and flag to
    ''' DragDropActions.SelectProjektAndScrollIntoView and refreshes the outlines.
    ''' </summary>
    Private Sub Event_radtivitmProjekt_GotFocus(sender As Object, e As RoutedEventArgs) Handles radtivProjekte.GotFocus

        Try
            If TypeOf sender Is RadTileViewItem Then

                _ProjektGUID = CStr(CType(sender, RadTileViewItem).Tag)

                'Diese Variable wird benötigt, um nach dem Speichern eines Projektes screenrefreshed die Selection wieder an die richtige Stelle zu halten
                Dim radtivitmProjekt As Telerik.Windows.Controls.RadTileViewItem = CType(sender, Telerik.Windows.Controls.RadTileViewItem)

                Dim bolReparatur As Boolean = False
                Dim strPrjNr As String = String.Empty

                GetPrjNrAndReparaturFromTileViewItem(radtivitmProjekt, strPrjNr, bolReparatur)

                DragDropActions.SelectProjektAndScrollIntoView(strPrjNr, bolReparatur)

                BorderlineProjekt(strPrjNr, bolReparatur)

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Runs for each header panel created from the template, whose DataContext is the tile's
    ''' DataObjectProjekt. Pinned projects get a red-bordered pin button, and the close button
    ''' appears only for work-order projects.
    ''' </summary>
    Private Sub Event_stpHeader_Loaded(sender As Object, e As RoutedEventArgs)

        Try
            Dim stp As StackPanel = CType(sender, StackPanel)

            Dim dobjProjekt As DataObjectProjekt = CType(stp.DataContext, DataObjectProjekt)

            Dim btn As Button = CType(stp.FindName("btnProjektPinned"), Button)
            Dim btnArbAuftragClose As Button = CType(stp.FindName("btnArbAuftragClose"), Button)


            If dobjProjekt.Pinned = True Then
                btn.BorderBrush = New SolidColorBrush(Colors.Red)
                btn.BorderThickness = New Thickness(1, 1, 1, 1)
            End If

            btnArbAuftragClose.Visibility = If(dobjProjekt.Arbeitsauftrag, Visibility.Visible, Visibility.Collapsed)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' The button's Tag holds the document stored when the work-order list was built.
    ''' </summary>
    Private Sub Event_radbtnEditArbAuf_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim fctArbeitsauftrag As Dokumentenmanagement.API.Dokument = DirectCast(DirectCast(sender, FrameworkElement).Tag, Dokumentenmanagement.API.Dokument)
            MainWindow.EditArbAuf(fctArbeitsauftrag)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' A full rebuild is enough here, because Main.DroppedArbAuftrag was cleared when the
    ''' work-order project's tile was built, so the rebuild leaves that tile out.
    ''' </summary>
    Private Sub Event_radbtnArbAufClose_Click(sender As Object, e As RoutedEventArgs)
        Try
            SetProjektDataIntoView()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Leaves both ByRef values untouched when the tile holds no ProjektTileViewItem, which is why
    ''' callers initialise them first to an empty string and False.
    ''' </summary>
    Private Sub GetPrjNrAndReparaturFromTileViewItem(pradtivitm As RadTileViewItem, ByRef pstrPrjNr As String, ByRef pbolReparatur As Boolean)
        Try

            If TypeOf pradtivitm.Content Is RadFluidContentControl Then
                Dim radflcPrj As RadFluidContentControl = CType(pradtivitm.Content, RadFluidContentControl)
                If TypeOf radflcPrj.SmallContent Is ProjektTileViewItem Then
                    Dim uscPrj As ProjektTileViewItem = CType(radflcPrj.SmallContent, ProjektTileViewItem)
                    pstrPrjNr = CType(uscPrj.Tag, String)
                    pbolReparatur = uscPrj.Reparatur
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Event_ProjektAnsicht_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Try

            'Neu...
            InitControls()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds everything only once every tile is back in restored state; while any tile is
    ''' maximized or minimized the layout is left alone. The local radtivProjekte is the sender and
    ''' shadows the field.
    ''' </summary>
    Private Sub Event_radtivProjekte_TilesStateChanged(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radtivProjekte.TilesStateChanged

        Try

            Dim blnAllItemsAreRestored As Boolean = True

            'alle Items überprüfen und feststellen, ob sie im Normalzustand sind...
            Dim radtivProjekte As RadTileView = CType(sender, RadTileView)

            For Each fctitm As RadTileViewItem In DirectCast(radtivProjekte, System.Windows.Controls.ItemsControl).Items
                Dim uscItem As RadTileViewItem = CType(fctitm, RadTileViewItem)

                If uscItem.TileState <> TileViewItemState.Restored Then
                    blnAllItemsAreRestored = False
                    Exit For
                End If

            Next

            If blnAllItemsAreRestored = True Then
                'wenn alle im Normalzustand sind, die Liste neu laden und so damit den alten Zustand wieder herstellen...
                SetProjektDataIntoView()

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the focused tile: maximized goes to restored, and minimized or restored goes to
    ''' maximized, which in turn triggers the large-content handling in
    ''' Event_RadTileView_TileStateChanged.
    ''' </summary>
    Private Sub Event_btnEditProjekt_Click(sender As Object, e As RoutedEventArgs)
        Try

            If Not String.IsNullOrEmpty(_ProjektGUID) Then

                For Each fctitm As Telerik.Windows.Controls.RadTileViewItem In DirectCast(Me.radtivProjekte, System.Windows.Controls.ItemsControl).Items
                    Dim uscItem As Telerik.Windows.Controls.RadTileViewItem = CType(fctitm, Telerik.Windows.Controls.RadTileViewItem)
                    If CStr(DirectCast(uscItem, System.Windows.FrameworkElement).Tag) = _ProjektGUID Then
                        Select Case uscItem.TileState
                            Case Telerik.Windows.Controls.TileViewItemState.Maximized : uscItem.TileState = Telerik.Windows.Controls.TileViewItemState.Restored
                            Case Telerik.Windows.Controls.TileViewItemState.Minimized : uscItem.TileState = Telerik.Windows.Controls.TileViewItemState.Maximized
                            Case Telerik.Windows.Controls.TileViewItemState.Restored : uscItem.TileState = Telerik.Windows.Controls.TileViewItemState.Maximized
                        End Select
                        Exit For
                    End If
                Next
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' After confirmation, deletes the project for the selected date in the database, removes it
    ''' from AppSettings.Projekte and rebuilds the view. The loop stops at the matching tile whether
    ''' or not the user confirms, and a matching tile without a list entry is passed over.
    ''' </summary>
    Private Sub Event_btnDeleteProjekt_Click(sender As Object, e As RoutedEventArgs)

        Try

            If Not String.IsNullOrEmpty(_ProjektGUID) Then

                For Each fctitm As Telerik.Windows.Controls.RadTileViewItem In DirectCast(Me.radtivProjekte, System.Windows.Controls.ItemsControl).Items

                    If CType(CType(fctitm, System.Windows.FrameworkElement).Tag, String) = _ProjektGUID Then

                        'Projektposition in Datanbank löschen
                        Dim bolReparatur As Boolean = False
                        Dim strPrjNr As String = String.Empty

                        GetPrjNrAndReparaturFromTileViewItem(fctitm, strPrjNr, bolReparatur)

                        Dim objPrj As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc) (fc.PrjNr = strPrjNr And fc.Reparatur = bolReparatur))

                        Dim strPrjNrComplete As String = String.Empty

                        If IsNothing(objPrj) = False Then
                            If objPrj.PrjNr = "99999999" Then
                                strPrjNrComplete = "Standardprojekte "
                            Else
                                strPrjNrComplete = "Projekt: " & objPrj.PrjNr & " (" & objPrj.PrjBezeichnung & ") "
                            End If

                            If MessageBox.Show(strPrjNrComplete & "aus der Tagesplanung löschen ?", "Projekt löschen...", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then

                                ProjektData.DeleteProjekt(strPrjNr, bolReparatur, AppSettings.SelectedDate)

                                'Projekt aus der Dataset löschen, so ist es auch weg aus der Ansicht...
                                AppSettings.Projekte.Remove(objPrj)

                                'neue Ansicht erzeugen und Tagesplanung updaten...
                                SetProjektDataIntoView()

                            End If

                            'Sub schlussfolgern...
                            Exit For

                        End If

                    End If

                Next

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Finds the focused tile by its key and hands its number and repair flag to Bautagebuch; it
    ''' exits when no tile has been focused or the key is from before the last rebuild.
    ''' </summary>
    Private Sub Event_btnBautagebuch_Click(sender As Object, e As RoutedEventArgs)

        Try

            If String.IsNullOrEmpty(_ProjektGUID) Then Exit Sub

            Dim radtivitmSelected As Telerik.Windows.Controls.RadTileViewItem = Nothing

            For Each fctitm As Telerik.Windows.Controls.RadTileViewItem In DirectCast(Me.radtivProjekte, System.Windows.Controls.ItemsControl).Items

                If CType(CType(fctitm, System.Windows.FrameworkElement).Tag, String) = _ProjektGUID Then
                    radtivitmSelected = fctitm
                    Exit For
                End If
            Next

            If IsNothing(radtivitmSelected) Then Exit Sub

            Dim bolReparatur As Boolean = False
            Dim strPrjNr As String = String.Empty

            GetPrjNrAndReparaturFromTileViewItem(radtivitmSelected, strPrjNr, bolReparatur)

            'Bautagebuch des Projekts bearbeiten und hochladen...

            Bautagebuch.BautagebuchBearbeitenUndHochladen(strPrjNr, bolReparatur)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Flips the pinned flag, as 1 or 0 in the database and in the list entry, then rebuilds so the
    ''' header's red pin border reflects the new state. The standard tile is refused with a message.
    ''' </summary>
    Private Sub Event_btnProjektPinned_Click(sender As Object, e As RoutedEventArgs)

        Try
            If String.IsNullOrEmpty(_ProjektGUID) Then Exit Sub

            Dim radtivitmSelected As Telerik.Windows.Controls.RadTileViewItem = Nothing

            For Each fctitm As Telerik.Windows.Controls.RadTileViewItem In DirectCast(Me.radtivProjekte, System.Windows.Controls.ItemsControl).Items

                If CType(CType(fctitm, System.Windows.FrameworkElement).Tag, String) = _ProjektGUID Then
                    radtivitmSelected = fctitm
                    Exit For
                End If
            Next

            If IsNothing(radtivitmSelected) Then Exit Sub

            Dim bolReparatur As Boolean = False
            Dim strPrjNr As String = String.Empty

            GetPrjNrAndReparaturFromTileViewItem(radtivitmSelected, strPrjNr, bolReparatur)

            Dim objPrj As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc) (fc.PrjNr = strPrjNr And fc.Reparatur = bolReparatur))

            If Not IsNothing(objPrj) Then

                If strPrjNr = "99999999" Then
                    MessageBox.Show("diese Funktion ist für Standardprojekte nicht zulässig.", "Projektposition innerhlab der Tagesplanung...",
                                    MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                Else

                    ' bestehendes Flag umkehren
                    Dim bolpinned As Boolean = objPrj.Pinned
                    'Position auf pinned (1) setzenin der DB
                    ProjektData.SetDataPinned(strPrjNr, bolReparatur, (If(bolpinned, 0, 1)))
                    'im Projekt Pinned rollenumkehrt
                    objPrj.Pinned = (If(bolpinned, 0, 1))

                    Me.SetProjektDataIntoView()

                End If

                Exit Sub

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

End Class
