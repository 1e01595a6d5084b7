' Code-behind for a protocol search window whose DataContext is a ProtokollViewModel. A search
' combines the projects picked in the autocomplete box with projects whose number prefix falls
' inside an entered range, hands them to the view model and runs its search. Reset clears the view
' model selection and the inputs. The device text box and the device combo clear each other, and
' each event handler reports exceptions through CdMsgBox instead of letting them escape.
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs
Imports Classes
Imports DataObjects

Partial Public Class Protokoll

#Region "Window-Defs, Init, dispose, events..."

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Casts DataContext on each access, so every handler works against whatever view model is
    ''' assigned at that moment.
    ''' </summary>
    Public ReadOnly Property VM As ViewModels.ProtokollViewModel
        Get
            Return CType(Me.DataContext, ViewModels.ProtokollViewModel)
        End Get
    End Property

    Private Sub Event_radbtnStartSearch_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Cursor = Cursors.Wait
            '
            Dim currentProjekte = CType(Me.radacbFilterProjekt.SelectedItems, IEnumerable).Cast(Of Projekt).ToList()
            '
            If Me.txtPrjNrVon.Text.Trim <> String.Empty AndAlso Me.txtPrjNrBis.Text.Trim <> String.Empty Then
                'es sind prj-nrn angegeben
                Dim prjs = Me.GetPrjListNrVonBis(pstrPrjNrVon:=Me.txtPrjNrVon.Text.Trim(), pstrPrjNrBis:=Me.txtPrjNrBis.Text.Trim())
                ' Range matches are appended to the manual selection without a duplicate check, so
                ' a project chosen both ways is listed twice.
                If prjs.Count > 0 Then
                    currentProjekte.AddRange(prjs)
                End If
            End If
            '
            Me.VM.ProjekteSelected = currentProjekte
            Me.VM.StartSearch()
            ' The cursor is reset before the message box so the dialog does not show the wait
            ' cursor; the Finally covers the error path.
            Me.Cursor = Nothing
            '
            If VM.ProtokollEinträge.Count = 0 Then
                MessageBox.Show(messageBoxText:="für diese Kriterien wurden keine Aufzeichnungen gefunden!",
                    caption:="Auswertung Protokoll...", button:=MessageBoxButton.OK, icon:=MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Matches by number prefix: the bound lengths decide how many leading characters of each
    ''' trimmed PrjNr are compared. For example, von "12" and bis "15" accept "13045", because its
    ''' prefix "13" is between 12 and 15.
    ''' </summary>
    Private Function GetPrjListNrVonBis(ByVal pstrPrjNrVon As String, ByVal pstrPrjNrBis As String) As List(Of Projekt)
        Try
            Dim prjList As New List(Of Projekt)
            Dim iPrjNrVonI As Integer
            Dim iPrjNrBisI As Integer
            ' If either bound is not an integer, no project is checked and an empty list is
            ' returned.
            If Integer.TryParse(s:=pstrPrjNrVon, result:=iPrjNrVonI) = True AndAlso
                Integer.TryParse(s:=pstrPrjNrBis, result:=iPrjNrBisI) = True Then
                For Each p In ProjektData.Projekte
                    Dim strPrjNr As String = p.PrjNr.Trim()
                    Dim isVon As Integer = 0
                    Dim isBis As Integer = 0
                    ' Projects shorter than either bound, or whose prefixes are not numeric, are
                    ' skipped; the length check keeps Substring in range.
                    If strPrjNr.Length >= pstrPrjNrVon.Length AndAlso strPrjNr.Length >= pstrPrjNrBis.Length AndAlso
                        Integer.TryParse(strPrjNr.Substring(0, pstrPrjNrVon.Length), isVon) = True AndAlso
                        Integer.TryParse(strPrjNr.Substring(0, pstrPrjNrBis.Length), isBis) = True Then
                        ' With bounds of different lengths, each side uses its own prefix: von "1"
                        ' and bis "150" accept "1499", since 1 >= 1 and 149 <= 150.
                        If isVon >= iPrjNrVonI AndAlso isBis <= iPrjNrBisI Then
                            prjList.Add(item:=p)
                        End If
                    End If
                Next
            End If
            '
            Return prjList
        Catch ex As Exception
            ' On failure an empty list is returned, so the caller adds nothing to the selection.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of Projekt)
        End Try
    End Function

    Private Sub Event_AusLagern_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            ' The autocomplete box offers the same ProjektData.Projekte set that the range search
            ' scans.
            Me.radacbFilterProjekt.ItemsSource = ProjektData.Projekte
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radcboZeitKriterien_DropDownClosed(sender As Object, e As EventArgs) Handles radcboZeitKriterien.DropDownClosed
        Try
            ' The date field only gets focus when a time criterion other than Kein was chosen.
            If Me.VM.ZeitKriteriumSelected <> EnumProtokollZeitKriterium.Kein Then
                Me.raddtpDatumVon.Focus() 'fokus
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnAuswahlReset_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.VM.AuswahlReset()
            ' The search reads the project selection from this control, so it is cleared here
            ' along with the range boxes.
            TryCast(Me.radacbFilterProjekt.SelectedItems, System.Collections.IList).Clear()
            '
            Me.txtPrjNrVon.Text = String.Empty
            Me.txtPrjNrBis.Text = String.Empty
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnPrint_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Cursor = Cursors.Wait
            'print
            Me.VM.Print()
            Me.Cursor = Nothing
            '
            If VM.ProtokollEinträge.Count = 0 Then
                ' Print has already run when this check happens, so the notice follows a print
                ' attempt made on an empty list.
                MessageBox.Show(messageBoxText:="Keine Protokoll-Einträge zum Drucken vorhanden.",
                    caption:="Druckaufbereitung Protokoll...", button:=MessageBoxButton.OK, icon:=MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The device text and the device combo exclude each other. KeyDown runs before the key is
    ''' added to Text, so the check is queued until the typed key is in Text.
    ''' </summary>
    Private Sub Event_radwtbGeraet_KeyDown(sender As Object, e As KeyEventArgs)
        Try
            If TypeOf (sender) Is RadWatermarkTextBox Then
                Dim tb = CType(sender, RadWatermarkTextBox)
                ' The check runs after the pending input, when the key has been added to Text.
                Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background, New Action(
                    Sub()
                        ' tb is captured by the lambda, so the queued check reads the same box
                        ' that raised the key.
                        Try
                            ' Only non-blank text clears the combo; typing spaces leaves a
                            ' selected device in place.
                            If tb.Text.Trim.Length > 0 Then
                                If IsNothing(Me.VM.GerätSelected) = False Then
                                    Me.VM.GerätSelected = Nothing 'reset combo
                                End If
                            End If
                        Catch ex As Exception
                            ' The queued action runs after the outer Try has finished, so its
                            ' exceptions need their own catch here.
                            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                        End Try
                    End Sub))
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Only a non-empty selection clears the device search text; a change to no selection leaves
    ''' the text as it is.
    ''' </summary>
    Private Sub Event_radcboGeräte_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            If TypeOf (sender) Is RadComboBox Then
                If IsNothing(CType(sender, RadComboBox).SelectedItem) = False Then
                    If IsNothing(Me.VM.GerätSuchbegriff) = False Then
                        Me.VM.GerätSuchbegriff = Nothing 'reset TextBox
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
