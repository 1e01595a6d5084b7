' Main window that hosts the tab control and tells other views, through shared events, to load
' their data when their tab is picked. On Loaded it shows or hides the demo label and applies the
' menu colour scheme read from the database. On ContentRendered it sets a flag and then restores
' the saved tab. The SelectionChanged handler does nothing until that flag is set, so the restored
' tab is the first selection that triggers a data load.
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows.Controls

Public Class Main

#Region "Events"
    Public Shared Event MandantenWechsel As EventHandler
    Public Shared Event SetKostenanalyseData As EventHandler
    Public Shared Event SetBWAData As EventHandler
    Public Shared Event SetWochenplanDataData As EventHandler
    ''' <summary>
    ''' The Integer payload is a mode value, so both project-evaluation tabs share this one event.
    ''' </summary>
    Public Shared Event SetProjektauswertungData As EventHandler(Of Integer)
    Public Shared Event SetProjekteAktuellData As EventHandler
    Public Shared Event SetProjekteAuftragBestand As EventHandler
#End Region

    ''' <summary>
    ''' Set only in ContentRendered and never reset, so tab changes made while the window is still
    ''' building are ignored.
    ''' </summary>
    Private _bolContentRendered As Boolean = False

#Region "Lifecycle Methods"
    Private Sub Evt_Main_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Call InitControls()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_Main_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            _bolContentRendered = True
            With radtabChefInfoSystem
                ' Clearing the selection first makes the restored tab count as a new selection, so
                ' its event is raised.
                .SelectedItem = Nothing
                ' ModulSelect is a 1-based tab number. Example with 8 tabs: a value of 3 selects
                ' index 2, and a value of 9 is reset to 0, which gives index -1, so no tab is
                ' selected.
                If (Classes.AppSettings.ModulSelect > .Items.Count) Then Classes.AppSettings.ModulSelect = 0
                .SelectedIndex = Classes.AppSettings.ModulSelect - 1
            End With
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

    Private Sub Event_radtabChefInfoSystem_SelectionChanged(sender As Object, e As RadSelectionChangedEventArgs)
        Try
            If Not _bolContentRendered Then Exit Sub
            If Not (IsNothing(e.AddedItems)) Then
                If e.AddedItems.Count > 0 Then
                    Me.Cursor = Cursors.Wait
                    ' Tabs are matched by their Name, and a name not listed here raises no event.
                    Select Case DirectCast(e.AddedItems(0), Telerik.Windows.Controls.RadTabItem).Name
                        Case "radtabitmKostenanalyse"
                            RaiseEvent SetKostenanalyseData(Me, EventArgs.Empty)
                        Case "radtabitmBWA"
                            RaiseEvent SetBWAData(Me, EventArgs.Empty)
                        Case "radtabitmProjektauswertung"
                            RaiseEvent SetProjektauswertungData(Me, Classes.AppSettings.ProjektAuswertungModus.ProjektAuswertung)
                        Case "radtabitmProjektartenauswertung"
                            RaiseEvent SetProjektauswertungData(Me, Classes.AppSettings.ProjektAuswertungModus.ProjektArtenAuswertung)
                        Case "radtabitmLfdProjekte"
                            RaiseEvent SetProjekteAktuellData(Me, EventArgs.Empty)
                        Case "radtabitmAuftragsbestand"
                            RaiseEvent SetProjekteAuftragBestand(Me, EventArgs.Empty)
                        Case "radtabitmWochenplanung"
                            RaiseEvent SetWochenplanDataData(Me, EventArgs.Empty)
                    End Select
                End If
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs on every path, so the wait cursor set above is cleared even after an error or
            ' when no case matches.
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub InitControls()
        Try
            If (Classes.AppSettings.DemoModus.GetValueOrDefault()) Then
                lblDemoModus.Visibility = Windows.Visibility.Visible
            Else
                lblDemoModus.Visibility = Windows.Visibility.Collapsed
            End If
            'Codex-Farbschema
            Dim menuColorTheme As Common.VB.Styles.EnumCodexMenuColorTheme
            ' Reads the global setting, meaning only rows whose UserID is empty or NULL, not a
            ' per-user value.
            Dim strColorTheme As String = Common.VB.Classes.DataAccess.CStr(Application.DataAccess.DBScalar("XVELVELORGlobal", _
                                                                            "SELECT Wert FROM XVELVELORGlobal_Einstellungen " & _
                                                                            "WHERE Einstellung LIKE 'CodexMenuFarbschema' AND " & _
                                                                            "(UserID = '' OR UserID IS NULL)", Nothing))
            ' Any value that does not parse as an enum member falls back to the Online theme.
            If Not ([Enum].TryParse(strColorTheme, menuColorTheme)) Then
                menuColorTheme = Common.VB.Styles.EnumCodexMenuColorTheme.Online
            End If
            ' This is a shared style property, so the theme applies to every menu that uses this
            ' style.
            Common.VB.Styles.CodexMenuStyle.Colors.MenuColorTheme = menuColorTheme
        Catch ex As Exception
            ' Errors are shown in a dialog and not rethrown, so a failed setup still leaves the
            ' window open.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
