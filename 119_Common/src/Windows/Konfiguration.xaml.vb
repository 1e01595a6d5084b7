' Builds a settings window listing the tiles of a tile view handed in from outside, so the user
' can reorder or hide them and switch off the newsletter. The constructor stores the source view,
' and once the window content has rendered, InitControls copies each source tile into
' radtivInfoCenterKonfig. Each copy gets a simplified header, a hide checkbox and a position.
' Ticking a hide box moves that copy to the end of the order. OK writes each copy's position, or
' -1 for hidden ones, into the AppSettings module list and display settings and saves them, while
' Cancel only sets the Cancel flag; both close the window.
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs

Namespace Windows
Public Class Konfiguration
    ''' <summary>
    ''' Source tile view passed to the constructor; it is only read, never changed here.
    ''' </summary>
    Property radtivMain As RadTileView

    ''' <summary>
    ''' False after OK and true after Cancel; stays False if the window is closed some other way.
    ''' </summary>
    Public Property Cancel As Boolean
    ''' <summary>
    ''' Runs InitControls after rendering rather than in the constructor; any exception is shown in
    ''' the error dialog instead of escaping the event.
    ''' </summary>
    Private Sub Event_Konfiguration_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try

            InitControls()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the configuration tiles from radtivMain, visible ones first and collapsed ones
    ''' after, and sets the newsletter checkbox from the saved settings.
    ''' </summary>
    Private Sub InitControls()
        Try
            'Lockinglist 
            Dim lockingList As String()
            lockingList = Classes.AppSettings.LockingList.Split(","c)

            Dim _riv = radtivInfoCenterKonfig
            _riv.Items.Clear()

            ' Holds the highest position seen so far; collapsed tiles are numbered upward from it.
            Dim intSortIndex As Integer = -1

            Dim _visibility As Visibility

            ' Pass 1 copies visible tiles and pass 2 collapsed ones, so collapsed tiles end up
            ' after every visible tile. Tiles with any other visibility, such as Hidden, are never
            ' copied.
            For intSichtbar As Integer = 1 To 2
                If intSichtbar = 1 Then
                    _visibility = Visibility.Visible

                ElseIf intSichtbar = 2 Then
                    _visibility = Visibility.Collapsed
                End If

                For Each _itemMain As RadTileViewItem In radtivMain.Items
                    If _itemMain.Visibility = _visibility Then
                        'Sortierung festlegen
                        Dim _sort As Integer = 0
                        If _visibility = Visibility.Visible Then
                            ' Visible tiles keep their current position. Example: positions 0, 2,
                            ' 1 leave intSortIndex at 2, so two collapsed tiles get 3 and 4.
                            _sort = _itemMain.Position
                            If _sort > intSortIndex Then
                                intSortIndex = _sort
                            End If
                        ElseIf _visibility = Visibility.Collapsed Then
                            intSortIndex += 1
                            _sort = intSortIndex
                        End If
                        'Items in Konfigdialog übertragen
                        Dim _tag = _itemMain.Tag
                        Dim _name As String = _itemMain.Name
                        ' The source header must be a StackPanel, or the conversion throws and the
                        ' error dialog is shown. If it has several images or text blocks, the last
                        ' one of each wins.
                        Dim _header As Controls.StackPanel = _itemMain.Header
                        ' Image extrahieren
                        Dim _img As System.Windows.Media.ImageSource = Nothing
                        Dim _text As String = ""
                        For Each _item In _header.Children
                            If TypeOf _item Is Controls.Image Then
                                _img = CType(_item, Controls.Image).Source
                            ElseIf TypeOf _item Is Controls.TextBlock Then
                                _text = CType(_item, Controls.TextBlock).Text
                            End If
                        Next
                        ' und in einen neuen StackPanel einfügen
                        Dim _stpHeader As New Controls.StackPanel With {
                            .Orientation = Controls.Orientation.Horizontal,
                            .VerticalAlignment = VerticalAlignment.Center
                        }
                        With _stpHeader
                            ' The Apps tile gets a larger 64-pixel icon; every other tile uses 48
                            ' pixels.
                            If _itemMain.Name = "radtivitmApps" Then
                                .Children.Add(New Controls.Image With {
                                              .Source = _img,
                                              .Height = 64,
                                              .Width = 64
                                              })
                            Else
                                .Children.Add(New Controls.Image With {
                                              .Source = _img,
                                              .Height = 48,
                                              .Width = 48
                                              })
                            End If
                            .Children.Add(New Controls.TextBlock With {
                                          .Text = _text,
                                          .Margin = New Thickness(10, 0, 0, 0),
                                          .VerticalAlignment = VerticalAlignment.Center
                                          })
                        End With

                        'Content mit Checkbox für die Ausblendung erstellen
                        Dim _stpContent As New Controls.StackPanel With {
                            .Orientation = Controls.Orientation.Horizontal,
                            .VerticalAlignment = VerticalAlignment.Center,
                            .Name = "stpContent"
                        }

                        'Button für Ausblenden
                        With _stpContent
                            ' A collapsed source tile starts with its hide box ticked.
                            Dim _checked As Boolean
                            If _visibility = Visibility.Visible Then
                                _checked = False
                            Else
                                _checked = True
                            End If
                            ' The tag links the checkbox to its tile in Event_chkAusblenden_Click,
                            ' and the name lets the OK handler find the box inside the content
                            ' panel.
                            Dim _chkAusblenden As New Controls.CheckBox() With {
                                .Content = "",
                                .Margin = New Thickness(10, 0, 0, 0),
                                .Tag = _tag,
                                .Name = "chkAusblenden",
                                .IsChecked = _checked
                            }
                            AddHandler _chkAusblenden.Click, AddressOf Event_chkAusblenden_Click
                            .Children.Add(_chkAusblenden)
                            .Children.Add(New System.Windows.Controls.Label With {.Content = "ausblenden", .Margin = New Thickness(5, -6, 0, 0)})
                        End With

                        ' Ausnahmeregelung Modul "Apps"
                        Dim _boolEnabled As Boolean = True
                        ' A tile whose tag matches an entry in the comma-separated locking list is
                        ' added disabled, so the user cannot change its hide box.
                        If lockingList.Length > 0 Then
                            For Each item In lockingList
                                If item = _tag.ToString() Then
                                    _boolEnabled = False
                                    Exit For
                                End If
                            Next
                        End If

                        ' MinHeight and Position set the layout order of the copy; Tag and Name
                        ' are copied so the OK handler can map the copy back to its setting.
                        _riv.Items.Add(New RadTileViewItem With {
                            .Tag = _tag,
                            .Name = _name,
                            .Header = _stpHeader,
                            .Content = _stpContent,
                            .MinHeight = 80,
                            .Position = _sort,
                            .IsEnabled = _boolEnabled
                         })
                    End If
                Next
            Next

            _riv = Nothing

            ' A negative DisplayNewsletter means the newsletter is hidden; the OK handler writes
            ' -1 for hidden and 0 for shown.
            If Classes.AppSettings.Einstellungen.DisplayNewsletter < 0 Then
                chkNewsletterAusblenden.IsChecked = True
            Else
                chkNewsletterAusblenden.IsChecked = False
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the tile view whose items are to be configured; InitializeComponent must run first so
    ''' the named controls exist.
    ''' </summary>
    Public Sub New(pradtivMain As RadTileView)
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        radtivMain = pradtivMain
    End Sub

    ''' <summary>
    ''' Moves the tile whose hide box was just ticked to the last position and closes the gap it
    ''' leaves. Unticking changes no positions.
    ''' </summary>
    Private Sub Event_chkAusblenden_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf (sender) Is System.Windows.Controls.CheckBox Then
                Dim _tag = CType(sender, System.Windows.Controls.CheckBox).Tag.ToString()
                Dim _Name As String = CType(sender, System.Windows.Controls.CheckBox).Name
                Dim _chk = CType(sender, System.Windows.Controls.CheckBox)
                Dim _ItemPosition As Integer = 0
                If _chk.IsChecked Then
                    Dim _itemHide As RadTileViewItem = Nothing

                    ' Finds the configuration tile with the same tag as the clicked checkbox and
                    ' remembers its position.
                    For Each _Item As RadTileViewItem In radtivInfoCenterKonfig.Items
                        If _Item.Tag.ToString() = _tag Then
                            _ItemPosition = _Item.Position
                            _itemHide = _Item
                            Exit For
                        End If
                    Next

                    'Um den Wert 1 
                    For Each _Item As RadTileViewItem In radtivInfoCenterKonfig.Items
                        ' Only tiles strictly after the remembered position move up by one,
                        ' closing the gap. Example: with five tiles at 0 to 4 and the box at
                        ' position 1 ticked, tiles at 2, 3 and 4 become 1, 2 and 3.
                        If _Item.Position >= _ItemPosition Then
                            If _Item.Position <> _ItemPosition Then
                                If _Item.Position > _ItemPosition Then
                                    _Item.Position -= 1
                                End If
                            End If
                        End If
                    Next

                    ' The ticked tile takes the freed last slot, which is Count - 1, so 4 in the
                    ' five-tile example.
                    _itemHide.Position = radtivInfoCenterKonfig.Items.Count - 1
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both OK and Cancel; only OK writes and saves settings.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If sender Is radbtnOK Then
                _Cancel = False
                ' For each configuration tile, the current position becomes the saved module index
                ' unless its hide box is ticked.
                For Each _Item As RadTileViewItem In radtivInfoCenterKonfig.Items
                    Dim _Index As Integer = _Item.Position
                    Dim _Sichtbar As Boolean = False
                    Dim _ContentItems = _Item.Content
                    ' Looks for the checkbox named chkAusblenden in the content panel; if none is
                    ' found, the tile counts as not hidden.
                    If TypeOf (_ContentItems) Is Controls.StackPanel Then
                        Dim _Stp = CType(_ContentItems, Controls.StackPanel)
                        For Each SubItem As UIElement In _Stp.Children
                            If TypeOf (SubItem) Is Controls.CheckBox Then
                                Dim _chk = CType(SubItem, Controls.CheckBox)
                                If _chk.Name = "chkAusblenden" Then
                                    _Sichtbar = CBool(_chk.IsChecked)
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' A ticked hide box is saved as index -1, the same marker used for the
                    ' newsletter.
                    If _Sichtbar Then
                        _Index = -1
                    End If
                    ' Maps the tile name to its module entry and display setting. Find returns
                    ' nothing when no module has that name, so the assignment would throw and show
                    ' the error dialog. Tiles with unlisted names are skipped.
                    Select Case _Item.Name
                        Case "radtivitmPrjRep"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "PrjRep").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayPrjRep = _Index
                        Case "radtivitmWartung"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "Wartung").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayWartung = _Index
                        Case "radtivitmApps"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "Apps").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayApps = _Index
                        Case "radtivitmOP"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "OP").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayOP = _Index
                        Case "radtivitmMitarbeiter"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "Mitarbeiter").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayMitarbeiter = _Index
                        Case "radtivitmTermine"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "Termine").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayTermine = _Index
                        Case "radtivitmAbwesenheit"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "Abwesenheit").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayAbwesenheit = _Index
                        Case "radtivitmArchiv"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "Archiv").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayArchiv = _Index
                        Case "radtivitmRechPruef"
                            Classes.AppSettings.InfoCenterModule.Find(Function(m) m.ModulName = "RechPruef").ModulIndex = _Index
                            Classes.AppSettings.Einstellungen.DisplayRechPruef = _Index
                    End Select
                Next

                ' Hidden is stored as -1 and shown as 0, matching the negative check in
                ' InitControls.
                If chkNewsletterAusblenden.IsChecked Then
                    Classes.AppSettings.Einstellungen.DisplayNewsletter = -1
                Else
                    Classes.AppSettings.Einstellungen.DisplayNewsletter = 0
                End If

                ' Persists all the values written above in one save, only on OK.
                Classes.AppSettings.Einstellungen.SaveSettings()
            ElseIf sender Is radbtnCancel Then
                _Cancel = True
            End If

            ' Closes the window for OK, for Cancel and for any other sender that reaches this
            ' handler.
            Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
End Namespace
