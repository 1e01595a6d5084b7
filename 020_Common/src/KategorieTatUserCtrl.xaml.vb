' Hosts a grid of Tätigkeit records for one ArchivMember and lets the user add or edit them
' through the Tätigkeiten dialog. The add handler fills a new record with customer defaults from
' AppSettings and links it to the member's project or repair number. The edit handlers take the
' grid's selected item instead. Both paths end in EditTätigkeit, which limits the dialog's
' category to the member's category, saves on confirmation and refreshes the grid. ArchivMember
' must be set first, and the grid's ItemsSource must be a List(Of Tätigkeit); otherwise the
' resulting exceptions end in CdMsgBox.ShowErr.
Imports System.Windows
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls

''' <summary>
''' Interaktionslogik für KategorieTatUserCtrl.xaml
''' </summary>
Partial Public Class KategorieTatUserCtrl
    Private _ArchivMember As ArchivMember

    ''' <summary>
    ''' Write-only; the add handler and EditTätigkeit read the stored member for the project or
    ''' repair link and for the category.
    ''' </summary>
    Public WriteOnly Property ArchivMember As ArchivMember
        Set(value As ArchivMember)
            Me._ArchivMember = value
        End Set
    End Property

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    Private Sub Evt_radgrdStartTätigkeitKategorieTatEdit_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles radgrdKategorieTat.MouseDoubleClick
        Try
            ' With no selection, TryCast yields Nothing, which EditTätigkeit ignores.
            Dim TätigkeitInfo As WinArchivData.Tätigkeit = TryCast(radgrdKategorieTat.SelectedItem, WinArchivData.Tätigkeit)
            EditTätigkeit(TätigkeitInfo)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Public Sub Evt_StartTätigkeitKategorieTatAddNew(sender As Object, e As EventArgs)
        Try
            ' The customer's address, type and number come from AppSettings, and the date is
            ' today.
            Dim TätigkeitInfo As New WinArchivData.Tätigkeit With {.Datum = Date.Today, .KundenAdr = AppSettings.Kunde.GetAnschrift(False), .KundenArt = AppSettings.KundeLieferantInteressent, .KundenNr = AppSettings.KundeLieferantInteressentNr}
            ' When neither flag is set, the record gets no project or repair link; when both are
            ' set, the project branch wins because it is tested first.
            If _ArchivMember.Projekt = False And _ArchivMember.Reparatur = False Then
                EditTätigkeit(TätigkeitInfo)
            ElseIf _ArchivMember.Projekt = True Then
                TätigkeitInfo.Projekt = True
                TätigkeitInfo.PrjRepNr = _ArchivMember.PrjRepNr
                EditTätigkeit(TätigkeitInfo)
            ElseIf _ArchivMember.Reparatur = True Then
                ' A repair is marked by Projekt False together with the member's PrjRepNr.
                TätigkeitInfo.Projekt = False
                TätigkeitInfo.PrjRepNr = _ArchivMember.PrjRepNr
                EditTätigkeit(TätigkeitInfo)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Public Sub Evt_StartTätigkeitKategorieTatEdit(sender As Object, e As EventArgs)
        Try
            Dim TätigkeitInfo As WinArchivData.Tätigkeit = TryCast(radgrdKategorieTat.SelectedItem, WinArchivData.Tätigkeit)
            EditTätigkeit(TätigkeitInfo)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub EditTätigkeit(pKategorieTatInfo As WinArchivData.Tätigkeit)
        Try
            If Not IsNothing(pKategorieTatInfo) Then
                Dim dlgTätigkeit As New Tätigkeiten With {.Tätigkeit = pKategorieTatInfo}
                With dlgTätigkeit.radcboKategorie
                    ' The category list is replaced by the member's single category, which is
                    ' preselected, so the record can only be filed under that category.
                    .Items.Clear()
                    .Items.Add(New RadComboBoxItem With {.Content = _ArchivMember.Kategorie.Bezeichnung, .Tag = _ArchivMember.Kategorie.Bezeichnung})
                    .SelectedIndex = 0
                End With
                dlgTätigkeit.ShowDialog()

                ' Nothing is saved or refreshed when the dialog is cancelled.
                If dlgTätigkeit.Cancel = False Then
                    Dim msg As String = ""
                    ' Captured before the save call, so a record that arrived with RecordNr 0
                    ' counts as new whatever the save does to it.
                    Dim IsNew As Boolean = pKategorieTatInfo.RecordNr = 0
                    ' The object handed to the dialog is the one saved, together with the
                    ' follow-up date picked in the dialog; errors come back as text in msg.
                    WinArchivData.ProjektData.SetDataTätigkeiten(pKategorieTatInfo, dlgTätigkeit.raddtpWiedervorlage.SelectedDate, msg)
                    If Not String.IsNullOrEmpty(msg) Then
                        Dim Caption As String = "Beim Zurückschreiben der Tätigkeit ist folgender Fehler aufgetreten:"
                        CdMsgBox.ShowMsg(Caption, "Fehlermeldung", Caption &
                                         vbNewLine & vbNewLine & msg, "Details:",
                                         MessageBoxButton.OK, MessageBoxImage.Error)
                        ' On a save error, the grid is left untouched.
                        Exit Sub
                    End If

                    ' DirectCast throws if ItemsSource is not a List(Of Tätigkeit); the catch
                    ' below reports the exception.
                    Dim itemsSource As List(Of WinArchivData.Tätigkeit) = DirectCast(Me.radgrdKategorieTat.ItemsSource, List(Of WinArchivData.Tätigkeit))
                    If IsNew Then
                        ' Only new records are appended, since edited ones are already in the
                        ' list.
                        itemsSource.Add(pKategorieTatInfo)
                    End If
                    ' A plain List raises no change notifications, so Rebind is what makes both
                    ' additions and edits visible.
                    Me.radgrdKategorieTat.Rebind()
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub


End Class
