' Lets the user choose at most one default Lohnart in a grid. Ticking a checkbox clears IsDefault
' on every other row. OK sends the first default row's Nummer, or an empty string if there is
' none, to SynchroData.SetLohnartDefault, then closes.
Imports System.Windows.Controls

Public Class LohnartDefault

    Private Sub Event_chkIsDefault_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim ls_LagerortCode As String

        Try

            If TypeOf sender Is CheckBox Then

                ' The Tag holds the clicked row's Nummer, which identifies which row keeps its
                ' flag.
                ls_LagerortCode = DirectCast(sender, CheckBox).Tag.ToString

                ' Unticking does nothing here, so the user can leave no default at all.
                If Equals(DirectCast(sender, CheckBox).IsChecked, True) = True Then

                    For Each loc_Lohnart As DataObjects.Lohnart In radgrdLohnartDefault.ItemsSource

                        If loc_Lohnart.Nummer <> ls_LagerortCode And loc_Lohnart.IsDefault Then
                            loc_Lohnart.IsDefault = False
                        End If

                    Next

                    radgrdLohnartDefault.Rebind()

                End If

            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Private Sub Event_radbtnOKCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click

        Dim ls_LohnartDefault As String = String.Empty

        Try

            If sender Is radbtnOK Then

                ' The cast throws unless ItemsSource is a List(Of Lohnart); ShowErr reports it and
                ' the window stays open.
                Dim loc_SollLohnart As DataObjects.Lohnart = DirectCast(radgrdLohnartDefault.ItemsSource, List(Of DataObjects.Lohnart)).Find(Function(fc) fc.IsDefault)

                If Not IsNothing(loc_SollLohnart) Then
                    ls_LohnartDefault = loc_SollLohnart.Nummer
                End If

                SynchroData.SetLohnartDefault(ls_LohnartDefault)

            End If

            ' Cancel also reaches this line, closing without saving.
            Me.Close()

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try

    End Sub

End Class
