' Lists phone-call notes (Anrufliste records) in a grid and lets the user add or edit them through
' the AnruflisteDetail dialog. The add, edit and double-click handlers all funnel into
' EditAnrufliste. EditAnrufliste shows the dialog, writes the result back through
' SetDataAnrufliste and then updates the grid's list in place. ArchivMember has to be set before
' adding, because it decides whether a new note is linked to a project number or a repair number.
Imports Common.VB.Dialogs
Imports Common.VB.Data
Imports WinArchivData.ProjektData
Imports Common.VB.Data.Entities
Imports System.Windows

Public Class TelefonatUserCtrl

    ''' <summary>
    ''' Context for new notes; it is read only when adding, where its Projekt, Reparatur and
    ''' PrjRepNr values decide the link.
    ''' </summary>
    Private _ArchivMember As ArchivMember

    Public WriteOnly Property ArchivMember As ArchivMember
        Set(value As ArchivMember)
            _ArchivMember = value
        End Set
    End Property


    Private Sub Evt_radgrdTelefonate_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles radgrdTelefonate.MouseDoubleClick

        Try
            ' SelectedItem is Nothing when no row is selected, and EditAnrufliste then does
            ' nothing.
            Dim pAnrufliste As Anrufliste = CType(radgrdTelefonate.SelectedItem, Anrufliste)
            EditAnrufliste(pAnrufliste)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Public Sub Evt_StartAnruflisteTelefonatAddNew(sender As Object, e As EventArgs)

        ' A new note starts dated today, carries the current customer data from AppSettings and
        ' has status "Archiv".
        Try
            ' hier werden neue Anrufliste-Telefonate erfasst
            Dim newTelefonat As New Common.VB.Data.Entities.Anrufliste() With {.Datum = New Date?(Date.Today),
                                                                              .KundenNameOrt = AppSettings.Kunde.GetAnschriftAnrufliste,
                                                                              .KundenArt = AppSettings.KundeLieferantInteressent,
                                                                              .KundenNr = AppSettings.KundeLieferantInteressentNr,
                                                                              .Status = "Archiv"}
            ' With neither flag set, the note is saved without a project or repair link. If both
            ' flags are set, the Projekt branch wins, so only ProjektNr is filled.
            If Not _ArchivMember.Projekt And Not _ArchivMember.Reparatur Then
                EditAnrufliste(newTelefonat)

            Else
                If _ArchivMember.Projekt Then
                    newTelefonat.ProjektNr = _ArchivMember.PrjRepNr
                    EditAnrufliste(newTelefonat)

                ElseIf _ArchivMember.Reparatur Then
                    newTelefonat.ReparaturNr = _ArchivMember.PrjRepNr
                    EditAnrufliste(newTelefonat)

                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Public Sub Evt_StartAnruflisteTelefonatEdit(sender As Object, e As EventArgs)

        Try
            Dim pAnrufliste As Anrufliste = CType(radgrdTelefonate.SelectedItem, Anrufliste)
            EditAnrufliste(pAnrufliste)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Shared edit path. It ignores Nothing, and when the dialog reports Cancel it writes nothing
    ''' back and leaves the grid as it was.
    ''' </summary>
    Private Sub EditAnrufliste(pTelefonatInfo As Anrufliste)

        Try ' EditSchnittstelle 
            If Not IsNothing(pTelefonatInfo) Then

                Dim dlgAnruflisteDetail As New AnruflisteDetail
                dlgAnruflisteDetail.Anrufliste = pTelefonatInfo
                dlgAnruflisteDetail.ShowDialog()
                If Not dlgAnruflisteDetail.Cancel Then

                    Dim errMsg As String = ""
                    ' RecordNr 0 marks a record not yet stored. It is read before
                    ' SetDataAnrufliste runs, so the new-or-existing decision does not depend on
                    ' what that call does to the record.
                    Dim isNew = (pTelefonatInfo.RecordNr = 0)

                    'Daten zurückschreiben 
                    WinArchivData.ProjektData.SetDataAnrufliste(pTelefonatInfo, dlgAnruflisteDetail.raddtpWiedervorlage.SelectedDate, errMsg)

                    ' On a write-back error the message and its details are shown, and the grid is
                    ' left untouched.
                    If Not String.IsNullOrEmpty(errMsg) Then
                        Dim str As String = "Beim Zurückschreiben der Anruf-Notiz ist folgender Fehler aufgetreten:"
                        CdMsgBox.ShowMsg(str, "Fehlermeldung", str & vbCrLf & vbCrLf & errMsg, "Details:")
                        Exit Sub
                    End If

                    ' The grid's source is a plain List, which raises no change events, so each
                    ' change here is followed by Rebind to refresh the display.
                    Dim pAnrufListe As List(Of Anrufliste) = CType((radgrdTelefonate.ItemsSource), List(Of Anrufliste))
                    If isNew Then
                        pAnrufListe.Add(pTelefonatInfo)
                        radgrdTelefonate.Rebind()
                    Else
                        ' For an existing record, the row with the same RecordNr gets the four
                        ' edited fields copied over. If no row matches, nothing is copied and the
                        ' grid is not refreshed.
                        Dim getAnrufListe As Anrufliste = pAnrufListe.FirstOrDefault(Function(al) al.RecordNr = pTelefonatInfo.RecordNr)
                        If Not IsNothing(getAnrufListe) Then
                            getAnrufListe.Notiz = pTelefonatInfo.Notiz
                            getAnrufListe.Titel = pTelefonatInfo.Titel
                            getAnrufListe.Datum = pTelefonatInfo.Datum
                            getAnrufListe.Benutzer = pTelefonatInfo.Benutzer
                            radgrdTelefonate.Rebind()
                        End If
                    End If

                End If
                dlgAnruflisteDetail = Nothing
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
