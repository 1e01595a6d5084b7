' Asks for a PNG file name and, when the user confirms, opens that file through the dialog and
' closes it at End Using. Errors inside Try go to CdMsgBox.
Imports Microsoft.Win32
Imports Common.VB.Dialogs
Imports System.IO

Public Class ExportControlToImage
    Public Shared Sub Export(pobjControl As Object)
        Dim ext As String = "png"
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        dlg.DefaultExt = ext
        dlg.Filter = "Png (*.png)|*.png"

        Dim el As System.Windows.FrameworkElement = CType(pobjControl, System.Windows.FrameworkElement)

        Try

            If dlg.ShowDialog() Then
                Using stream As System.IO.Stream = dlg.OpenFile()
                End Using
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
