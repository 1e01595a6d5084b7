' Event handlers for the main window: three guards stop filter expanders from collapsing while
' their selection is empty, a shared dispatcher runs the main menu commands, and the map window is
' opened. Each expander guard cancels the collapse synchronously and only then shows its notice.
' Only one map window may exist at a time: the menu item is disabled while it loads, and
' OpenAdressenKarteAsync throws if _KarteWnd is already set. Every handler catches its exceptions
' and shows them through CdMsgBox.ShowErr.
Imports Classes
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports ViewModels
Imports Views

Partial Public Class Main
    Inherits Window
    Implements IViewStateManagerClient

#Region "Methods: Document Selection"

    ''' <summary>
    ''' e.Handled must be set before the first Await, because an Async Sub returns to the event
    ''' source there; yielding lets the preview event finish before the modal notice opens.
    ''' </summary>
    Private Async Sub Evt_radexpAuswahlArbAufBesBericht_PreviewCollapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpAuswahlArbAufBesBericht.PreviewCollapsed
        Try
            If lstAuswahlArbAufBesBericht.SelectedItems.Count = 0 Then
                e.Handled = True
                Await System.Threading.Tasks.Task.Yield()
                MessageBox.Show("Bitte wählen Sie mindestens eine Dokumentenauswahl aus.",
                                "WinGALLENEX - Hinweis",
                                MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Same collapse veto as the document selection, applied to the processing status list.
    ''' </summary>
    Private Async Sub Evt_radexpBearbStatus_PreviewCollapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpBearbStatus.PreviewCollapsed
        Try
            If lstBearbStatus.SelectedItems.Count = 0 Then
                e.Handled = True
                Await System.Threading.Tasks.Task.Yield()
                MessageBox.Show("Bitte wählen Sie mindestens einen Bearbeitungsstatus aus.",
                                "WinGALLENEX - Hinweis",
                                MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other two guards, the selection is read from the view model rather than from a
    ''' list box.
    ''' </summary>
    Private Async Sub Evt_radexpRubrik_PreviewCollapsed(sender As Object, e As RadRoutedEventArgs) Handles radexpRubrik.PreviewCollapsed
        Try
            If _RubrikSelectionVM.SelectedRubriken.Count = 0 Then
                e.Handled = True
                Await System.Threading.Tasks.Task.Yield()
                MessageBox.Show("Bitte wählen Sie mindestens eine Rubrik aus.",
                                "WinGALLENEX - Hinweis",
                                MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region


#Region "Commands MenuItems MainWindow"


    ''' <summary>
    ''' Select Case True matches the clicked item by reference, so one handler can serve several
    ''' menu items; a sender that matches no case does nothing.
    ''' </summary>
    Private Async Sub Evt_radmnuitmMain_Click(sender As Object, e As RadRoutedEventArgs)
        Try
            Select Case True
                Case sender Is radmnuitmRefresh      'Refresh / aktualiseren
                    Refresh()

                Case sender Is radmnuitmToday        'zurück zu heute
                    radschedTerminPlaner.CurrentDate = Date.Today

                Case sender Is radmnuitmCheckStatus  'Check altes Datum 
                    ' A False result shows the notice with today's date formatted as two-digit
                    ' day, month and year.
                    If CheckStatus() = False Then
                        CdMsgBox.ShowMsg("keine geplanten Aufträge vor dem: " &
                                     Date.Today.ToString("dd.MM.yy") & ".", "Status-Check...",
                                     MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                    End If

                Case sender Is radmnuitmKonfig       'Konfigurationseinstellungen
                    ' The employee view counts as visible when its row is at least 5 high, so a
                    ' height of 135 gives True and 0 gives False.
                    Dim x As New AllgKonfigViewModel With {
                        .DemoModusAvailable = AppSettings.DemoModusAvailable,
                        .DemoModus = AppSettings.DemoModus,
                        .MitarbeiterAnsicht = rowMitarbeiter.Height.Value >= 5,
                        .SymboleKarteGross = AppData.Einstellungen.SymboleKarteGross,
                        .ArbAufAlleFristMonate = AppData.Einstellungen.ArbAufAlleFristMonate
                    }
                    Dim konfigDlg As New KonfigWnd(x) With {
                        .WindowStartupLocation = WindowStartupLocation.CenterScreen
                    }
                    konfigDlg.ShowDialog()

                    ' Demo mode is copied back and written to the INI file only when it is
                    ' available, stored as "1" or "0".
                    If AppSettings.DemoModusAvailable Then
                        AppSettings.DemoModus = x.DemoModus
                        Common.VB.Classes.IniFileHelper.WriteToIni("Beta", "WinGALLENEXDemo", If(AppSettings.DemoModus, "1", "0"), AppSettings.VelvelorPathServer & "\calsavex.ini")
                    End If

                    If x.MitarbeiterAnsicht Then
                        ' The default height of 135 is applied only when the row is hidden, so a
                        ' row the user resized to 200 keeps its height.
                        If rowMitarbeiter.Height.Value < 5 Then
                            rowMitarbeiter.Height = New GridLength(135)
                        End If
                    Else
                        rowMitarbeiter.Height = New GridLength(0)
                    End If
                    AppData.Einstellungen.ArbAufAlleFristMonate = x.ArbAufAlleFristMonate
                    AppData.Einstellungen.SymboleKarteGross = x.SymboleKarteGross
                    ' Refreshes so the changed settings take effect.
                    Refresh()

                Case sender Is radmnuitmMap         'Karte 
                    ' Disabling the menu item prevents a second click from starting another map
                    ' while this one loads.
                    Me.Cursor = Cursors.Wait
                    SetInfoText(" bitte etwas Geduld, lade Adressen der Arbeitsaufträge... ")
                    radmnuitmMap.IsEnabled = False
                    Try
                        Await OpenAdressenKarteAsync()
                    Catch
                        ' If the failure happened after the window was assigned, the item stays
                        ' disabled; Throw passes the error to the outer handler, and Finally
                        ' resets the info text and cursor on both paths.
                        If _KarteWnd Is Nothing Then
                            radmnuitmMap.IsEnabled = True
                        End If
                        Throw
                    Finally
                        SetInfoText("")
                        Me.Cursor = Nothing
                    End Try
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region


#Region "Karte"

    ''' <summary>
    ''' Geographische Karte anzeigen
    ''' </summary>
    ''' <remarks>opens the map with the address positions</remarks>
    Private Async Function OpenAdressenKarteAsync() As Task
        ' Precondition: no map window may exist yet.
        If IsNothing(_KarteWnd) = False Then
            Throw New InvalidOperationException(String.Format("Ungültiger Zustand: {0} ist nicht NULL.", NameOf(_KarteWnd)))
        End If
        _KarteWnd = New KarteArbAufListWnd
        With _KarteWnd
            .Owner = Me
            .radmapArbAufList.Visibility = Visibility.Hidden
            .ShowInTaskbar = True
            .Topmost = True
            ' Fills the right half of the owner's size at the top of the screen; for an 1200x800
            ' owner the window is 600 wide, 800 high, at Left 600.
            .Height = CDbl(Me.ActualHeight)
            .Width = CDbl(Me.ActualWidth) / 2
            .Top = 0
            .Left = CDbl(Me.ActualWidth) / 2
        End With
        ' The Closed handler is attached and the addresses are loaded before Show, so the window
        ' appears with its data.
        AddHandler _KarteWnd.Closed, AddressOf Evt_KarteWnd_Closed
        Await RefreshAdressenKarteAsync()
        _KarteWnd.Show()
    End Function

#End Region


End Class
