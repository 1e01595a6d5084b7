' Lets the user load a project's Bauphase entries into a grid, tick the ones to keep, and save
' them under a new name as a building block through BZPData.ProjektData.SetDataProjektBaustein.
' Phases come from AppSettings.ProjektÜbersichtBauphasen, either by typing a project number (Enter
' or the open button, both via ProjektÖffnen) or by picking one in the FindList search dialog.
' Both paths put new Bauphase copies in the grid, so ticking rows leaves the shared AppSettings
' list unchanged. Each handler catches its own exceptions and reports them with CdMsgBox.ShowErr.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB.Dialogs
Imports CommonPlanBZP.DataObjects

Partial Public Class Bausteine
    ''' <summary>
    ''' Loading only wires up the project-number auto-complete; the grid stays empty until a project
    ''' is opened or searched.
    ''' </summary>
    Private Sub Event_Bausteine_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitControls()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#Region "Events"
    ''' <summary>
    ''' OK validates and saves before closing; Abbrechen skips the whole block and closes at once.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then

                Dim bausteine As New List(Of Bauphase)
                If radgrdBauphasen.ItemsSource IsNot Nothing Then
                    For Each bp As Bauphase In radgrdBauphasen.ItemsSource
                        ' Only Bezeichnung and Dauer are copied, so the saved block carries no
                        ' project number or tick state from the source rows.
                        If bp.Checked Then bausteine.Add(New Bauphase With {.Bezeichnung = bp.Bezeichnung, .Dauer = bp.Dauer})
                    Next
                End If

                ' An empty grid and a grid with nothing ticked both end here, and the dialog stays
                ' open.
                If bausteine.Count = 0 Then
                    MessageBox.Show("Zum Erstellen von Bausteinen muss min. eine Bauphase ausgewählt werden.", "Baustein erstellen...", MessageBoxButton.OK, MessageBoxImage.Information)
                    radgrdBauphasen.Focus()
                    Return
                End If

                ' The name has already had special characters stripped by the LostFocus handler on
                ' txtBaustein.
                If String.IsNullOrEmpty(txtBaustein.Text) Then
                    MessageBox.Show("Bitte geben Sie einen Namen für den Baustein ein." & vbCrLf & "Unter diesem Namen wird der Baustein zukünftig im Bauzeitenplaner verwaltet.", "Baustein erstellen...", MessageBoxButton.OK, MessageBoxImage.Information)
                    txtBaustein.Focus()
                    Return
                End If

                Dim exists As Boolean = False

                ' exists is handed to the save call to report a name clash; when it comes back
                ' True the dialog stays open so another name can be typed.
                BZPData.ProjektData.SetDataProjektBaustein(txtBaustein.Text, bausteine, exists)

                If exists Then
                    MessageBox.Show("Baustein: '" & txtBaustein.Text & " existiert bereits." & vbCrLf & _
                                    "Bitte wählen Sie einen anderen Namen.", "Baustein speichern...", MessageBoxButton.OK, MessageBoxImage.Information)

                    txtBaustein.Focus()
                    Return
                End If

            End If

            ' Reached for Abbrechen, or for OK once every check and the save have passed; each
            ' failed check returns before this.
            Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnProjektÖffnen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektÖffnen.Click
        Try

            ' An empty project number does nothing, with no message.
            If Not String.IsNullOrEmpty(actbProjektNr.Text) Then ProjektÖffnen()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnProjektSuchen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektSuchen.Click
        Try

            Dim selection As New List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
            selection.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {.FieldName = "PrjNr", .Header = "Projekt-Nr.", .IsReadOnly = True, _
                                                   .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(70)})

            selection.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {.FieldName = "Suchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, _
                                                   .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            selection.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {.FieldName = "Kunde", .Header = "Kunde", .IsReadOnly = True, _
                                                   .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            selection.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {.FieldName = "Telefon", .Header = "Telefon", .IsReadOnly = True, _
                                                   .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            selection.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {.FieldName = "PrjBezeichnung", .Header = "Bezeichnung", .IsReadOnly = True, _
                                                   .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            selection.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo With {.FieldName = "SelectAll", .Header = "", .IsReadOnly = True, _
                                                   .IsSortable = False, .IsFilterable = False, .IsVisible = False})

            ' The search lists AppSettings.ProjektAuswahl with single selection; the hidden
            ' SelectAll column is neither shown nor sortable.
            Dim selectedValues As List(Of Object) = FindList.ShowFindList(AppSettings.ProjektAuswahl.OfType(Of Object).ToList, selection, _
                                                                          "Projektauswahl...", SelectionMode.Single, True, "", "", 0, 0, False, False, "", Nothing, False)

            If selectedValues.Count > 0 Then
                ' With single selection only the first returned item counts, and it is converted
                ' to ProjektAuswahl to read its PrjNr.
                Dim projekt As DataObjects.ProjektAuswahl = selectedValues.Item(0)
                Dim prjNr As String = projekt.PrjNr
                actbProjektNr.Text = prjNr

                Dim prjBphasen As New List(Of Bauphase)
                For Each bp As Bauphase In AppSettings.ProjektÜbersichtBauphasen
                    ' This path compares PrjNr exactly and keeps Reparatur phases, unlike
                    ' ProjektÖffnen, which trims, ignores case and drops them; a project with no
                    ' phases yields an empty grid, which OK then rejects as nothing ticked.
                    If bp.PrjNr = prjNr Then prjBphasen.Add(New Bauphase With {.PrjNr = bp.PrjNr, .Bezeichnung = bp.Bezeichnung, .Dauer = bp.Dauer, .Checked = True})
                Next

                radgrdBauphasen.ItemsSource = prjBphasen
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_actbProjektNr_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles actbProjektNr.PreviewKeyDown
        Try

            If e.Key = Key.Enter Then
                ' Enter with an empty box is ignored, the same as the open button.
                If Not String.IsNullOrEmpty(actbProjektNr.Text) AndAlso e.Key = Key.Enter Then ProjektÖffnen()
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Public so a caller can rebuild the auto-complete provider, for example after
    ''' AppSettings.ProjektAuswahl has changed.
    ''' </summary>
    Public Sub InitControls()
        Try

            SetValuesAutoCompleteBox()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub ProjektÖffnen()
        Try

            Dim prjBphasen As New List(Of Bauphase)
            For Each bp As Bauphase In AppSettings.ProjektÜbersichtBauphasen
                ' Matching trims and upper-cases both sides, so a typed " ab12" finds phases
                ' stored as "AB12 "; Reparatur phases are left out, and every copied row starts
                ' ticked.
                If bp.PrjNr.Trim.ToUpper = actbProjektNr.Text.Trim.ToUpper AndAlso Not bp.Reparatur Then prjBphasen.Add(New Bauphase With {.PrjNr = bp.PrjNr, .Bezeichnung = bp.Bezeichnung, .Dauer = bp.Dauer, .Checked = True})
            Next

            If prjBphasen.Count = 0 Then
                MessageBox.Show("Kein Projekt mit Nummer: " & actbProjektNr.Text & " gefunden.", "Projekt suchen...", MessageBoxButton.OK, MessageBoxImage.Information)
                ' Clearing the grid keeps phases from a previously opened project from being saved
                ' under the number that was not found.
                radgrdBauphasen.ItemsSource = Nothing
                actbProjektNr.Focus()
            Else
                radgrdBauphasen.ItemsSource = prjBphasen
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub SetValuesAutoCompleteBox()
        Try

            ' The provider draws its suggestions from the same AppSettings.ProjektAuswahl list
            ' that the search dialog shows, with the NurAktive and NurProjekte flags set.
            Dim prv As New AutoCompleteBoxProjektNrProvider(AppSettings.ProjektAuswahl)
            prv.NurAktive = True
            prv.NurProjekte = True
            actbProjektNr.Provider = prv

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every focus loss of the name box, so the text checked and saved by OK is the cleaned
    ''' one.
    ''' </summary>
    Private Sub Event_CheckSonderzeichen_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtBaustein.LostFocus
        Try

            If TypeOf sender Is TextBox Then
                Dim txt As TextBox = CType(sender, TextBox)
                txt.Text = BZPData.ProjektData.RemoveSonderzeichen(txt.Text)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_actbProjektNr_Loaded(sender As Object, e As RoutedEventArgs) Handles actbProjektNr.Loaded
        Try

            ' Focusing on load lets the user type a project number straight away.
            actbProjektNr.Focus()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

End Class
