' Lists reminders in a grid and acts on the selected one: it opens the archive program filtered by
' the reminder's customer, project and first title word, reschedules it through a calendar dialog,
' or deletes it. Deleting another user's reminder needs a permission setting. Bulk deletion for
' the current user or for all users is not done here; it is requested from the host through an
' event. After a data-source change succeeds, the shared reminder list is updated and the grid is
' rebound. The grid layout is persisted through a lazily built view state manager keyed by
' StorageKey.
Imports Common.VB.Classes.ViewStateManager
Imports Empfänger = System.String
Imports Common.VB.Interfaces
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Calvario.Configuration.Contract

Namespace UserControls
    Public Class ucArchiv

        Implements IViewStateManagerClient

        ''' <summary>
        ''' The flag is True when only the current user's reminders should go and False for all
        ''' users; the subscriber performs the deletion.
        ''' </summary>
        Public Event RequestErinnerungenLoeschen As EventHandler(Of Events.RequestErinnerungenLoeschenEventArgs)


        Private _VSM As ViewStateManager
        ''' <summary>
        ''' Built on first access with one grid view state, stored in the computer/user settings
        ''' under StorageKey and the grid's name; later calls reuse it.
        ''' </summary>
        Private ReadOnly Property IViewStateManagerClient_VSM As ViewStateManager Implements IViewStateManagerClient.VSM
            Get
                If IsNothing(_VSM) Then
                    _VSM = New ViewStateManager

                    _VSM.ViewStates.Add(New RadGridViewViewState(Me.StorageKey, Me.radgrdErinnerungen.Name, Classes.AppSettings.ComputerUserSettings))
                End If
                Return _VSM
            End Get
        End Property

        Public ReadOnly Property StorageKey As String
            Get
                ' Uses the runtime type name, so a derived control gets its own key and its own
                ' stored layout.
                Return "InfoCenter_" & Me.GetType.Name
            End Get
        End Property

        Public Sub New()
            Try
                InitializeComponent()
                ' Sets the German language so that dates and numbers in bindings use German
                ' formatting.
                Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage("de-DE")
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub WinarchivAufrufen(sender As Object, e As RoutedEventArgs)
            Try
                If IsNothing(Me.radgrdErinnerungen.SelectedItem) Then
                    System.Windows.MessageBox.Show("Bitte wählen Sie zuerst eine Erinnerung aus der Liste aus.", "Erinnerung löschen")
                    Exit Sub
                End If
                Dim EA As Classes.Erinnerung = CType(Me.radgrdErinnerungen.SelectedItem, Classes.Erinnerung)
                Dim KundeNr As String = If(EA.ErinnerungProjekt.PrjKunde.KundeNr, "")
                Dim ProjektNr As String = If(EA.ProjektNr, "")
                If Not String.IsNullOrEmpty(ProjektNr) Then
                    ' Repairs get "R" and other projects "P", so repair project 1234 becomes
                    ' "R1234"; an empty number stays empty without a prefix.
                    ProjektNr = If(EA.Reparatur, "R", "P") & ProjektNr
                End If
                Dim Betreff As String = If(EA.Titel, "")
                Dim SearchString As String = ""
                ' Only the first word is searched: "Wartung Heizung" gives "Wartung"; a title with
                ' no space, or one starting with a space, gives an empty search string.
                Dim i As Integer = Betreff.IndexOf(" ")
                If i > 0 Then
                    SearchString = Strings.Left(Betreff, i)
                End If
                Classes.ProgramCaller.CallWinArchiv(Classes.AppSettings.DataAccess.FirmenNr, KundeNr, ProjektNr, SearchString)
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub WinArchivVerschieben(sender As Object, e As RoutedEventArgs)
            Try
                If IsNothing(Me.radgrdErinnerungen.SelectedItem) Then
                    System.Windows.MessageBox.Show("Bitte wählen Sie zuerst eine Erinnerung aus der Liste aus.", "Erinnerung verschieben")
                    Exit Sub
                End If
                Dim EA As Classes.Erinnerung = CType(Me.radgrdErinnerungen.SelectedItem, Classes.Erinnerung)
                Dim NeuesDatum As New Windows.Kalender
                NeuesDatum.ShowDialog()
                If Not NeuesDatum.Cancel Then

                    ' The full DateTime is compared; an unpicked date gives Nothing, which is
                    ' treated as False, so nothing changes.
                    If NeuesDatum.radcalKalender.SelectedDate <> EA.Datum Then
                        Dim neuZeitpunkt As DateTime = NeuesDatum.radcalKalender.SelectedDate.Value

                        Dim NewDS As New Classes.DataSource
                        Dim sErr As String = ""
                        ' Failure is reported through the sErr text instead of an exception;
                        ' non-empty text aborts before the local list is touched.
                        NewDS.ErinnerungVerschieben(EA, neuZeitpunkt, sErr)
                        If Not String.IsNullOrEmpty(sErr) Then
                            Dim sMsg As String = "Die Erinnerung konnte nicht verschoben werden."
                            Common.VB.Dialogs.CdMsgBox.ShowMsg(sMsg, "Fehlermeldung", sMsg & vbCrLf & vbCrLf & sErr, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                            Exit Sub
                        End If

                        ' A reminder moved past the current time leaves the list, while one moved
                        ' to now or earlier stays with its new date.
                        If neuZeitpunkt > Now Then
                            Classes.AppSettings.ErinnerungDataContext.Liste.Remove(EA)
                        Else
                            EA.Datum = neuZeitpunkt
                        End If
                        ' Rebind makes the grid show the removal or the changed date.
                        Me.radgrdErinnerungen.Rebind()
                    End If
                End If
                NeuesDatum = Nothing

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub WinarchivLoeschen(sender As Object, e As RoutedEventArgs)
            Try
                If IsNothing(Me.radgrdErinnerungen.SelectedItem) Then
                    System.Windows.MessageBox.Show("Bitte wählen Sie zuerst eine Erinnerung aus der Liste aus.", "Erinnerung löschen")
                    Exit Sub
                End If
                Dim EA As Classes.Erinnerung = CType(Me.radgrdErinnerungen.SelectedItem, Classes.Erinnerung)

                ' The user comparison ignores case, so users can always delete their own
                ' reminders; other users' reminders need the permission setting.
                If Not String.Equals(EA.Mitarbeiter, Classes.AppSettings.WDUserName, StringComparison.OrdinalIgnoreCase) Then
                    If Not Classes.AppSettings.Einstellungen.ErinnerungenLoeschenErlauben Then
                        System.Windows.MessageBox.Show("Ihnen fehlt das Benutzerrecht, Erinnerungen für andere Bearbeiter zu löschen." & vbCrLf & vbCrLf & "Dieses Benutzerrecht wird in der Velvelor-Konfiguration eingestellt.", "Erinnerung...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
                        Exit Sub
                    End If
                End If

                Dim NewDS As New Classes.DataSource
                Dim sErr As String = ""
                NewDS.ErinnerungLoeschen(EA, sErr)
                If Not String.IsNullOrEmpty(sErr) Then
                    Dim sMsg As String = "Die Erinnerung konnte nicht gelöscht werden."
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(sMsg, "Fehlermeldung", sMsg & vbCrLf & vbCrLf & sErr, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Exit Sub
                End If

                ' The reminder is removed locally only after the data source reported no error, so
                ' the grid does not lose an entry that still exists.
                Classes.AppSettings.ErinnerungDataContext.Liste.Remove(EA)
                Me.radgrdErinnerungen.Rebind()

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub WinArchivLoeschenMeinBenutzer(sender As Object, e As RoutedEventArgs)
            Try

                ' True limits the requested bulk deletion to the current user's reminders.
                RaiseEvent RequestErinnerungenLoeschen(Me, New Events.RequestErinnerungenLoeschenEventArgs(True))
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub WinArchivLoeschenAlleBenutzer(sender As Object, e As RoutedEventArgs)
            Try
                ' False requests deletion for all users through the same event.
                RaiseEvent RequestErinnerungenLoeschen(Me, New Events.RequestErinnerungenLoeschenEventArgs(False))
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub
    End Class
End Namespace
