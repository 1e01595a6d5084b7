' Opens whichever history entry is double-clicked, choosing the action from the entry's DokuTyp
' text. Printouts and letters go to the report helper or to Explorer, depending on the file
' extension. Activity entries open read-only in the Tätigkeiten dialog, and voice notes, notes,
' mails and pictures are handed to Explorer. Any exception is reported through CdMsgBox.
Imports Common.VB.Dialogs
Imports System.IO
Imports System.Windows

Public Class VerlaufUserCtrl

    Private Sub Evt_radgrdVerlauf_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles radgrdVerlauf.MouseDoubleClick

        Try
            Dim rowgrid As Telerik.Windows.Controls.RadGridView = CType(sender, Telerik.Windows.Controls.RadGridView)
            ' A double-click with no selected row leaves SelectedItem as Nothing and is ignored.
            If Not IsNothing(CType(sender, Telerik.Windows.Controls.RadGridView).SelectedItem) Then
                Dim verleufViewItem As ViewModels.VerlaufViewModel = CType(rowgrid.SelectedItem, ViewModels.VerlaufViewModel)

                ' DokuTyp values not listed below fall through with no action.
                Select Case verleufViewItem.DokuTyp
                    Case "Ausdruck", "Brief"

                        Dim pFileName = verleufViewItem.Model.DateiName
                        If File.Exists(pFileName) Then
                            ' ToUpper makes the extension check case-insensitive: "Angebot.Pdf"
                            ' becomes "ANGEBOT.PDF" and matches ".PDF". Extensions other than .LL,
                            ' .PDF, .DOC, .DOCX and .RTF are skipped silently.
                            If pFileName.ToUpper.EndsWith(".LL") Then
                                ' The path goes inside a quoted ReportFile parameter, so a path
                                ' with spaces stays one value.
                                Common.VB.Classes.Reporting.WinReportHelper.StartWinReport("Modul=0003 Modus=P ReportFile=""" & pFileName & """", False)
                            ElseIf (pFileName.ToUpper.EndsWith(".PDF") Or pFileName.ToUpper.EndsWith(".DOC") Or pFileName.ToUpper.EndsWith(".DOCX") Or pFileName.ToUpper.EndsWith(".RTF")) Then
                                System.Diagnostics.Process.Start("explorer", """" & pFileName & """")
                            End If
                        Else
                            ' Only this case reports a missing file; the file-based cases below
                            ' skip a missing file without any message.
                            MessageBox.Show("Datei: " & pFileName & " liegt nicht im Dokumentenordner vor.", "prüfe Report-Datei", MessageBoxButton.OK, MessageBoxImage.Information)
                        End If

                    Case "Telefonat", "Besuch", "Tätigkeit (ohne Kategorie)"
                        Dim dlgTätigkeiten As New Tätigkeiten
                        ' The OK button is disabled, so the activity can be viewed here but not
                        ' confirmed.
                        dlgTätigkeiten.radbtnOK.IsEnabled = False
                        dlgTätigkeiten.Tätigkeit = verleufViewItem.Model
                        dlgTätigkeiten.ShowDialog()
                    Case "Sprachnotiz"
                        Dim pFileName = verleufViewItem.Model.DateiName
                        If File.Exists(pFileName) Then
                            ' The path is wrapped in quotes, so Explorer receives it as one
                            ' argument even when it contains spaces.
                            System.Diagnostics.Process.Start("explorer", """" & pFileName & """")
                        End If
                    Case "Notiz"
                        Dim pFileName = verleufViewItem.Model.DateiName
                        If File.Exists(pFileName) Then
                            System.Diagnostics.Process.Start("explorer", """" & pFileName & """")
                        End If
                    Case "Mail"
                        Dim pFileName = verleufViewItem.Model.DateiName
                        If File.Exists(pFileName) Then
                            System.Diagnostics.Process.Start("explorer", """" & pFileName & """")
                        End If
                    Case "Bild"
                        Dim pFileName = verleufViewItem.Model.DateiName
                        If File.Exists(pFileName) Then
                            System.Diagnostics.Process.Start("explorer", """" & pFileName & """")
                        End If
                End Select

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
