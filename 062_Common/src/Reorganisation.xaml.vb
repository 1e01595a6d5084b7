' A WPF window that compares booking data over a chosen date range and lets the user write
' corrections back to the database. ContentRendered sets the default range. Start runs one or both
' checks, selected by chkNachkalkulation and chkWinPlaner. Each check fills radlstProtokoll with a
' grey header label followed by one CheckBox per finding. Korrektur collects the SQL held in the
' ticked CheckBoxes' Tag and executes it as one batch. Changing either date, or running Korrektur,
' clears the list, so the user must start the checks again before making further corrections.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports CommonPlanBZP.Classes
Imports Common.VB.Dialogs

Partial Public Class Reorganisation
    ''' <summary>
    ''' Backing field for RefreshData. It is set to True only after at least one correction
    ''' succeeds, and nothing in this class sets it back to False.
    ''' </summary>
    Private _RefreshData As Boolean

    ''' <summary>
    ''' The caller can read this after the window closes to decide whether its own data must be
    ''' reloaded.
    ''' </summary>
    Public Property RefreshData As Boolean
        Get
            Return Me._RefreshData
        End Get
        Set(ByVal value As Boolean)
            Me._RefreshData = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the master checkbox state to every CheckBox in the list, including a Nothing
    ''' (indeterminate) state. The header labels are skipped by the type test.
    ''' </summary>
    Private Sub Event_chkMarkierung_Click(sender As Object, e As RoutedEventArgs)
        Try
            For Each lstitmProtokoll As Object In Me.radlstProtokoll.Items
                If TypeOf lstitmProtokoll Is CheckBox Then
                    CType(lstitmProtokoll, CheckBox).IsChecked = Me.chkMarkierung.IsChecked
                End If
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Findings belong to the period they were computed for, so any date change discards them. This
    ''' keeps Korrektur from running SQL that came from another period.
    ''' </summary>
    Private Sub Event_raddtpVonBis_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles raddtpVon.SelectionChanged, raddtpBis.SelectionChanged
        Try
            Me.radlstProtokoll.Items.Clear()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the batch from the ticked entries only. A Tag is used only if it contains UPDATE,
    ''' INSERT or DELETE, compared case-insensitively. It is then split on "|", and every piece
    ''' becomes its own command. For example, "UPDATE x|DELETE y" adds two commands.
    ''' </summary>
    Private Sub Event_radbtnKorrektur_Click(sender As Object, e As RoutedEventArgs)
        Dim lstSQLCommands As New List(Of String)
        Dim QueryKeyWords As String() = {"UPDATE", "INSERT", "DELETE"}

        Try
            Me.Cursor = Cursors.Wait
            For Each lstitmProtokoll As Object In Me.radlstProtokoll.Items
                ' IsChecked is a nullable Boolean. Inside AndAlso, a Nothing value counts as not
                ' ticked.
                If TypeOf lstitmProtokoll Is CheckBox AndAlso CType(lstitmProtokoll, CheckBox).IsChecked Then
                    With CType(lstitmProtokoll, CheckBox)
                        Dim gloQueries As String = CType(.Tag, String)

                        ' A single matching keyword anywhere in the Tag admits all of its
                        ' "|"-separated parts, not only the parts that contain the keyword.
                        If QueryKeyWords.Any(Function(Query As String) gloQueries.ToUpper.Contains(Query.ToUpper)) Then
                            Dim arrQueries As String() = gloQueries.Split("|"c)

                            For Each strQueries As String In arrQueries
                                lstSQLCommands.Add(strQueries)
                            Next
                        End If
                    End With
                End If
            Next
            ' When nothing qualifies, no SQL runs and no message appears, but the list is still
            ' cleared below.
            If lstSQLCommands.Count > 0 Then
                'SQL-Commands ausführen:
                Me.Cursor = Cursors.Wait
                ' Only the number of successful commands is used here. Failed commands are not
                ' reported by this window.
                Dim SQLCommandBatchWorkerResult As SQLCommandBatchWorkerResult = SQLCommandBatchWorker.ExecuteSQLCommands(lstSQLCommands)
                Dim intSuccess As Integer = SQLCommandBatchWorkerResult.SuccessfulSQLCommands.Count
                Me.Cursor = Nothing

                ' The message wording depends on the count, and RefreshData is raised only when
                ' one or more commands actually succeeded.
                Select Case intSuccess
                    Case 0
                        MessageBox.Show("es wurden keine Korrekturen vorgenommen.", "Datenabgleich...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Case 1
                        MessageBox.Show("es wurden eine Korrektur vorgenommen.", "Datenabgleich...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Me._RefreshData = True
                    Case Else
                        MessageBox.Show("es wurden " & intSuccess.ToString & " Korrekturen vorgenommen.", "Datenabgleich...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Me._RefreshData = True
                End Select
            End If
            ' The findings are now stale, so they are cleared. To see what remains, the user must
            ' run Start again.
            Me.radlstProtokoll.Items.Clear()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs even on an exception, so the wait cursor set above never stays on.
            Me.Cursor = Nothing
        End Try
    End Sub

    Private Sub Event_radbtnSchliessen_Click(sender As Object, e As RoutedEventArgs)
        Try
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Controls are initialised on ContentRendered, so defaults are applied once the window has
    ''' been rendered.
    ''' </summary>
    Private Sub Event_Reorganisation_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Call InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radbtnStart_Click(sender As Object, e As RoutedEventArgs)
        Try
            Call StartCheck()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The default range runs from three months ago to today. The picker cannot display dates more
    ''' than 12 months back, which matches the one-year limit enforced in StartCheck. Korrektur
    ''' stays disabled until a check yields entries.
    ''' </summary>
    Private Sub InitControls()
        Try
            Me.raddtpVon.SelectedDate = DateAdd(DateInterval.Month, -3, Date.Today)
            Me.raddtpVon.DisplayDateStart = DateAdd(DateInterval.Month, -12, Date.Today)
            Me.raddtpBis.SelectedDate = Date.Today

            Me.lblNachkalkulationResult.Visibility = Visibility.Collapsed
            Me.lblWinPlanerResult.Visibility = Visibility.Collapsed

            Me.radbtnKorrektur.IsEnabled = False
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Validation happens in a fixed order, and any failure returns before the list is touched.
    ''' First the range must be complete and ordered. Then it may reach back at most one year. Then
    ''' at least one check must be selected.
    ''' </summary>
    Private Sub StartCheck()
        Try
            If Me.raddtpVon.SelectedDate Is Nothing OrElse Me.raddtpBis.SelectedDate Is Nothing OrElse Me.raddtpVon.SelectedDate.Value > Me.raddtpBis.SelectedDate.Value Then
                MessageBox.Show("ungültiger Beobachtungszeitraum!", "prüfe Auswahlkriterien...", MessageBoxButton.OK, MessageBoxImage.Information)
                Me.raddtpVon.Focus()
                Exit Sub
            End If
            ' A start date 14 months ago, for example, is reset to exactly one year ago. The run
            ' is still aborted, so the user can review the corrected range and press Start again.
            If Me.raddtpVon.SelectedDate < DateAdd(DateInterval.Year, -1, Today) Then
                MessageBox.Show("Beobachtungszeitraum max. ein Jahr rückwirkend!", "prüfe Auswahlkriterien...", MessageBoxButton.OK, MessageBoxImage.Information)
                Me.raddtpVon.SelectedDate = DateAdd(DateInterval.Year, -1, Today)
                Me.raddtpVon.Focus()
                Exit Sub
            End If
            ' The comparison "Not ... = True" treats an indeterminate (Nothing) checkbox the same
            ' as unticked.
            If Not Me.chkNachkalkulation.IsChecked = True AndAlso Not Me.chkWinPlaner.IsChecked = True Then
                MessageBox.Show("Sie haben keine Prüfungen ausgewählt!", "prüfe Auswahlkriterien...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Old findings and the result label are cleared before either check runs, so the list
            ' holds only this run's output.
            Me.radlstProtokoll.Items.Clear()
            Me.lblNachkalkulationResult.Visibility = Visibility.Collapsed
            If Me.chkNachkalkulation.IsChecked = True Then
                Dim userCBs As New List(Of CheckBox)

                With Me
                    Dim lstDataMissingPRJ As New List(Of String)
                    ' The call fills lstDataMissingPRJ with project identifiers and userCBs with
                    ' ready-made CheckBoxes, whose Tag carries the correction SQL. Both lists are
                    ' read afterwards.
                    Dim lstDataBuchungen As List(Of String) = CommonPlanBZP.Classes.PlanBZPData.CheckNachkalkulationProjektdaten(.raddtpVon.SelectedDate.Value, .raddtpBis.SelectedDate.Value, lstDataMissingPRJ, userCBs, Nothing, False)
                    Dim strIn As String

                    ' Projects are listed one per line. The surrounding wording switches between
                    ' singular and plural based on the count.
                    If lstDataMissingPRJ.Count > 0 Then
                        strIn = "Achtung: für " &
                                If(lstDataMissingPRJ.Count = 1,
                                "folgendes Projekt",
                                "folgende Projekte") & ":" & vbNewLine
                        For Each strProiekt As String In lstDataMissingPRJ
                            strIn &= strProiekt & vbNewLine
                        Next
                        strIn &= "liegen Daten (Lohnwerte) aus der Nachkalkulation-, aber kein Projekt im BZP vor." & vbNewLine &
                                 "Bitte importieren Sie bei Bedarf zunächst " &
                                 If(lstDataMissingPRJ.Count = 1,
                                 "das Projekt",
                                 "die Projekte") &
                                 " aus Velvelor."

                        MessageBox.Show(strIn, "prüfe Projekte aus der Nachkalkulation...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                    ' The header label is added first, followed by the CheckBoxes. Because the
                    ' checkboxes are not CheckBoxes' type-matched labels, Korrektur and the master
                    ' checkbox ignore the header.
                    If userCBs.Count > 0 Then
                        'Darstellung im ListView:
                        Me.radlstProtokoll.Items.Add(New Telerik.Windows.Controls.Label With {.Foreground = New SolidColorBrush(Colors.White),
                                                                 .Background = New SolidColorBrush(Colors.Gray),
                                                                 .Content = "für diese " & userCBs.Count.ToString & " Buchungen aus den Lohnwerten liegen keine Zuordnungen im Planer vor: "})
                        ' The loop runs backwards, so the last finding returned appears first
                        ' under the header.
                        For i As Integer = userCBs.Count - 1 To 0 Step -1
                            Me.radlstProtokoll.Items.Add(userCBs(i))
                        Next

                        ' Shows a red count when there are findings, or green text when there are
                        ' none. The label appears whenever this check has run.
                        With Me.lblNachkalkulationResult
                            .Visibility = Visibility.Visible
                            If userCBs.Count = 1 Then
                                .Content = "eine Buchung gefunden!"
                            Else
                                .Content = userCBs.Count.ToString & " Buchungen gefunden!"
                            End If

                            .Foreground = New SolidColorBrush(Colors.Red)
                        End With
                    Else
                        With Me.lblNachkalkulationResult
                            .Visibility = Visibility.Visible
                            .Content = "keine Unregelmäßigkeiten."
                            .Foreground = New SolidColorBrush(Colors.Green)
                        End With
                    End If
                End With
            End If

            ' The second check follows the same pattern. Its section is appended after the first
            ' check's section, so the list can hold two headed groups.
            Me.lblWinPlanerResult.Visibility = Visibility.Collapsed
            If Me.chkWinPlaner.IsChecked = True Then
                Dim userCBs As New List(Of CheckBox)

                With Me
                    ' userCBs is filled by the called method, and its CheckBoxes carry SQL in Tag
                    ' just as in the first check.
                    BZPData.ProjektData.CheckProjektdatenBZP(.raddtpVon.SelectedDate.Value, .raddtpBis.SelectedDate.Value, userCBs)

                    If userCBs.Count > 0 Then
                        'Darstellung im ListView:
                        Me.radlstProtokoll.Items.Add(New Telerik.Windows.Controls.Label With {.Foreground = New SolidColorBrush(Colors.White),
                                                                 .Background = New SolidColorBrush(Colors.Gray),
                                                                 .Content = "für diese " & userCBs.Count.ToString & " Buchung(en) aus dem WinPlaner liegen keine Zuordnungen im WinBZP vor: "})
                        For i As Integer = userCBs.Count - 1 To 0 Step -1
                            Me.radlstProtokoll.Items.Add(userCBs(i))
                        Next

                        With Me.lblWinPlanerResult
                            .Visibility = Visibility.Visible
                            If userCBs.Count = 1 Then
                                .Content = "eine Buchung gefunden!"
                            Else
                                .Content = userCBs.Count.ToString & " Buchungen gefunden!"
                            End If

                            .Foreground = New SolidColorBrush(Colors.Red)
                        End With
                    Else
                        With Me.lblWinPlanerResult
                            .Visibility = Visibility.Visible
                            .Content = "keine Unregelmäßigkeiten."
                            .Foreground = New SolidColorBrush(Colors.Green)
                        End With
                    End If
                End With
            End If

            ' Items are added only as a header plus at least one CheckBox. A non-empty list
            ' therefore always means there is something selectable to correct.
            If Me.radlstProtokoll.Items.Count > 0 Then
                Me.radbtnKorrektur.IsEnabled = True
            Else
                Me.radbtnKorrektur.IsEnabled = False
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
End Class
