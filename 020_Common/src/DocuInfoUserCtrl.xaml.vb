' Backs a control pairing a document grid with a viewer: changing the selected row loads that
' entry's path into the viewer, and double-clicking a row opens the file in an external
' application. Both handlers read the grid's selected item and show any exception in an error
' dialog.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs

Public Class DocuInfoUserCtrl

    Private Sub Evt_radgrdDocuInfos_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles radgrdDocuInfos.MouseDoubleClick

        Try

            ' TryCast gives Nothing when no row is selected or the item is not a DocuInfo, so
            ' nothing is opened.
            Dim docInfo As WinArchivData.DocuInfo = TryCast(radgrdDocuInfos.SelectedItem, WinArchivData.DocuInfo)

            ' A path that no longer exists is skipped without any message.
            If IsNothing(docInfo) = False AndAlso IO.File.Exists(docInfo.FullName.Trim.ToUpper) Then

                ' UseShellExecute opens the file with the application associated with its type.
                Dim proc = New Process() With {
                    .StartInfo = New ProcessStartInfo(docInfo.FullName) With {.UseShellExecute = True}
                }

                proc.Start()

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    Private Sub Evt_radgrdDocuInfos_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles radgrdDocuInfos.SelectionChanged

        Try

            Dim docInfo As WinArchivData.DocuInfo = TryCast(radgrdDocuInfos.SelectedItem, WinArchivData.DocuInfo)

            ' With nothing selected, an empty string clears the preview.
            ucDocuViewer.Document = If(IsNothing(docInfo), "", docInfo.FullName)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
