' A WPF dialog for picking a project number from a Telerik grid. The choice is left in
' PrjNrSelected for the caller to read once the window has closed, and it is Nothing after a
' cancel. The choice is made by OK, by double-clicking a row, or by entering a new repair order
' number that is first checked against AppSettings.ProjektAuswahl and then inserted through
' PlanBZPData. The search box narrows the grid through one CustomFilterDescriptor, which is
' created on first use and then shared.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls

Public Class ProjektAuswahl
    ''' <summary>
    ''' Lazily builds the filter from the grid's data columns and registers it with the grid only
    ''' once, so later reads return the same descriptor and the grid never gets a second copy.
    ''' </summary>
    Public ReadOnly Property CustomFilterDescriptor As CustomFilterDescriptor
        Get
            If IsNothing(_CustomFilterDescriptorProjekte) Then
                _CustomFilterDescriptorProjekte = New CustomFilterDescriptor(radgrdProjekte.Columns.OfType(Of Telerik.Windows.Controls.GridViewDataColumn))
                radgrdProjekte.FilterDescriptors.Add(_CustomFilterDescriptorProjekte)
            End If
            Return _CustomFilterDescriptorProjekte
        End Get
    End Property
    Private _CustomFilterDescriptorProjekte As CustomFilterDescriptor

    ''' <summary>
    ''' Set by OK, double-click or a new order, and cleared by Cancel; it keeps whatever it last
    ''' held if the window is closed some other way.
    ''' </summary>
    Private _PrjNrSelected As String
    Public Property PrjNrSelected() As String
        Set(value As String)
            _PrjNrSelected = value
        End Set
        Get
            Return _PrjNrSelected
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shared handler for both buttons, told apart by comparing sender with each button instance.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is Me.radbtnOK Then
                ' With nothing selected, OK shows a hint and returns before Close, so the dialog
                ' stays open.
                If IsNothing(Me.radgrdProjekte.SelectedItem) Then
                    MessageBox.Show("Bitte wählen Sie das Projekt aus das der Bauphase zugeordnet werden soll.", "Auswahl Reparaturprojekte...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                Else
                    ' The selected row must be a DataObjects.ProjektAuswahl, because the cast
                    ' assumes the grid is bound to that type.
                    _PrjNrSelected = CType(Me.radgrdProjekte.SelectedItem, DataObjects.ProjektAuswahl).PrjNr
                End If
            ElseIf sender Is Me.radbtnAbbrechen Then
                _PrjNrSelected = Nothing
            End If
            Me.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Only resets the search text; the grid filter changes only through the text box's TextChanged
    ''' handler.
    ''' </summary>
    Private Sub Event_btnSuchbegriffLöschen_Click(sender As Object, e As RoutedEventArgs)
        Me.txtSuchbegriff.Text = String.Empty
    End Sub

    Private Sub Event_radgrdListPosition_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles radgrdProjekte.MouseDoubleClick
        Try
            ' A double-click with no selected row does nothing, and the window stays open.
            If Not IsNothing(Me.radgrdProjekte.SelectedItem) Then
                _PrjNrSelected = CType(Me.radgrdProjekte.SelectedItem, DataObjects.ProjektAuswahl).PrjNr
                Me.Close()
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_txtSuchbegriff_TextChanged(sender As Object, e As Controls.TextChangedEventArgs)
        Try
            ' Every keystroke sets the new search text as the filter value, creating the
            ' descriptor on the first call.
            Me.CustomFilterDescriptor.FilterValue = Me.txtSuchbegriff.Text
            Me.txtSuchbegriff.Focus()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnRepNeu_Click(sender As Object, e As RoutedEventArgs) Handles radbtnRepNeu.Click
        Try
            ' The prompt text is built with vbCrLf breaks so that the input field follows the
            ' explanation on its own lines.
            Dim Msg As String = "Falls der Auftrag noch nicht angelegt wurde haben Sie hier die Möglichkeit eine vorübergehende Auftragsnummer einzugeben. Sie können die Daten (Kunde, Suchbegriff etc.) bei Bedarf später ändern indem Sie die Bauphase auswählen (anklicken) und anschließend innerhalb der Navigationsleiste die Funktion: 'Projektdaten bearbeiten' auswählen." & vbCrLf & vbCrLf & "Auftragsnummer: "
            Dim ParamPrompt As New DialogParameters
            ParamPrompt.Content = New TextBlock With {.Text = Msg, .TextWrapping = TextWrapping.Wrap, .Width = 250}
            ParamPrompt.Header = "neuer Reparaturauftrag..."
            ' The prompt is non-blocking, so all checking and inserting happens in
            ' Event_RepNeu_Closed once the prompt closes.
            ParamPrompt.Closed = AddressOf Me.Event_RepNeu_Closed
            Telerik.Windows.Controls.RadWindow.Prompt(ParamPrompt)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_RepNeu_Closed(ByVal sender As Object, ByVal e As WindowClosedEventArgs)
        Try
            ' Cancel or an empty entry leaves the dialog open without changing the selection.
            If e.DialogResult = True Then
                If String.IsNullOrEmpty(e.PromptResult) Then
                    Exit Sub
                End If

                For Each Eintrag As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                    ' The trimmed input is compared, and only repair entries count as duplicates:
                    ' for " 4711 ", an existing repair entry "4711" stops the insert, while a
                    ' non-repair project "4711" does not.
                    If Eintrag.PrjNr = e.PromptResult.Trim AndAlso Eintrag.Reparatur = True Then
                        Dim ParamAlert As New DialogParameters
                        ParamAlert.Content = "Auftrag: " & Eintrag.PrjNr & " wurde bereits angelegt."
                        ParamAlert.Header = "prüfe Auftragsnummer..."
                        Telerik.Windows.Controls.RadWindow.Alert(ParamAlert)
                        Exit Sub
                    End If
                Next
                ' The length check runs after trimming and after the duplicate check, so
                ' "123456789" (9 characters) is rejected but "12345678" passes.
                If e.PromptResult.Trim.Length > 8 Then
                    Dim ParamAlert As New DialogParameters
                    ParamAlert.Content = "Projektnummer darf max. 8 Zeichen lang sein."
                    ParamAlert.Header = "prüfe Auftragsnummer..."
                    Telerik.Windows.Controls.RadWindow.Alert(ParamAlert)
                    Exit Sub
                End If
                'dann muss ein Eintrag angelegt werden
                CommonPlanBZP.Classes.PlanBZPData.InsertNewProjekt(e.PromptResult.Trim, "???", "", "", "", "", "", "", True, -1, CStr(False), CStr(0), 0.0, Nothing, False)
                ' The trimmed number becomes the selection, so the caller receives exactly what
                ' was inserted.
                _PrjNrSelected = e.PromptResult.Trim
                Me.Close()
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
