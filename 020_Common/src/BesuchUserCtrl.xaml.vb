' Lists visit activities in a grid and lets the user create or edit one in a dialog, then writes
' the result back and updates the grid in place. Double-click and the public edit handler pass the
' selected row, while the add handler builds a new visit dated today from the current customer
' settings; all three end in EditTätigkeit. The archive member given through the write-only
' property decides whether a new visit is linked to a project or repair number, so it must be set
' before the add handler runs.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports Common.VB.Dialogs

Public Class BesuchUserCtrl

    ''' <summary>
    ''' Stays Nothing until the property is set; the add handler then fails on a null reference,
    ''' which its Catch shows as an error.
    ''' </summary>
    Private _ArchivMember As ArchivMember

    Public WriteOnly Property ArchivMember As ArchivMember
        Set(value As ArchivMember)

            _ArchivMember = value

        End Set
    End Property

#Region "Tätigkeit"

    ''' <summary>
    ''' With no row selected, SelectedItem is Nothing and EditTätigkeit does nothing.
    ''' </summary>
    Private Sub Evt_radgrdBesuche_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles radgrdBesuche.MouseDoubleClick

        Try

            Dim BesInfo As WinArchivData.Tätigkeit = radgrdBesuche.SelectedItem

            EditTätigkeit(BesInfo)

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only where it is attached to an event from outside this
    ''' class.
    ''' </summary>
    Public Sub Evt_StartTätigkeitBesuchAddNew(sender As Object, e As EventArgs)

        Try

            Dim newTätigkeit As New WinArchivData.Tätigkeit(WinArchivData.ArchivKategorie.EnumInterneKategorie.Besuch) With {
                .Datum = DateTime.Today,
                .KundenAdr = AppSettings.Kunde.GetAnschrift(False),
                .KundenArt = AppSettings.KundeLieferantInteressent,
                .KundenNr = AppSettings.KundeLieferantInteressentNr
            }

            ' Projekt is checked before Reparatur, so if both are set the visit is linked as a
            ' project; a repair link stores the same number with Projekt False.
            If _ArchivMember.Projekt = False And _ArchivMember.Reparatur = False Then

                EditTätigkeit(newTätigkeit)

            ElseIf _ArchivMember.Projekt = True Then

                newTätigkeit.Projekt = True

                newTätigkeit.PrjRepNr = _ArchivMember.PrjRepNr

                EditTätigkeit(newTätigkeit)

            ElseIf _ArchivMember.Reparatur = True Then

                newTätigkeit.Projekt = False

                newTätigkeit.PrjRepNr = _ArchivMember.PrjRepNr

                EditTätigkeit(newTätigkeit)

            End If

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Public Sub Evt_StartTätigkeitBesuchEdit(sender As Object, e As EventArgs)

        Try

            Dim Selected As WinArchivData.Tätigkeit = radgrdBesuche.SelectedItem

            EditTätigkeit(Selected)

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub EditTätigkeit(pBesuchInfo As WinArchivData.Tätigkeit)

        Try

            If IsNothing(pBesuchInfo) = False Then

                Dim TätigkeitDlg As New Tätigkeiten
                TätigkeitDlg.Tätigkeit = pBesuchInfo

                With TätigkeitDlg
                    .ShowDialog()

                    ' On cancel nothing is written back and the grid is left as it is.
                    If .Cancel Then
                        Return
                    End If
                End With

                Dim errMsg As String = ""
                ' A RecordNr of 0 marks a record not yet stored; the flag is taken before the
                ' write-back, so that call, which gets the object itself, cannot change which grid
                ' branch runs.
                Dim add = pBesuchInfo.RecordNr = 0

                ' Failure comes back as text in errMsg rather than as an exception; any non-empty
                ' text stops before the grid is touched.
                WinArchivData.ProjektData.SetDataTätigkeiten(pBesuchInfo, TätigkeitDlg.raddtpWiedervorlage.SelectedDate, errMsg)

                If Not String.IsNullOrEmpty(errMsg) Then

                    Dim überschrift As String = "Beim Zurückschreiben der Tätigkeit ist folgender Fehler aufgetreten:"

                    CdMsgBox.ShowMsg(überschrift, "Fehlermeldung", überschrift & ControlChars.NewLine & ControlChars.NewLine & errMsg,
                                     "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return
                End If

                ' The grid's source list is changed directly, and Rebind makes the grid show the
                ' change.
                Dim gridItemSource As List(Of WinArchivData.Tätigkeit) = radgrdBesuche.ItemsSource

                If add = True Then ' neue Tätigkeit

                    ' Nur hinzufügen wenn Besuch-Tätigkeit
                    If pBesuchInfo.InterneKategorie = WinArchivData.ArchivKategorie.EnumInterneKategorie.Besuch Then
                        gridItemSource.Add(pBesuchInfo)
                        radgrdBesuche.Rebind()
                    End If

                Else ' geänderte Tätigkeit

                    For Each archivInfo As WinArchivData.Tätigkeit In gridItemSource
                        If archivInfo.RecordNr = pBesuchInfo.RecordNr Then
                            If Not pBesuchInfo.InterneKategorie = WinArchivData.ArchivKategorie.EnumInterneKategorie.Besuch Then
                                ' A visit whose category is no longer Besuch leaves the grid;
                                ' otherwise only the four shown columns are copied over.
                                gridItemSource.Remove(archivInfo)
                            Else
                                archivInfo.wr = pBesuchInfo.wr
                                archivInfo.Titel = pBesuchInfo.Titel
                                archivInfo.Datum = pBesuchInfo.Datum
                                archivInfo.Mitarbeiter = pBesuchInfo.Mitarbeiter
                            End If
                            radgrdBesuche.Rebind()
                            ' Leaving right after the match ends the loop before the enumerator
                            ' moves on, which would fail after the Remove above.
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
