' Wraps file transfers to and from a server that needs a user name and password. UpLoadFile and
' DownLoadFile block until done and return False on any exception; DownLoadFile also writes a
' German status text into its ByRef argument. DownLoadFileBackground starts an asynchronous
' WebClient download whose completion is handled in DownloadFileCompleted. On success that handler
' raises the shared NotifyDownloadCompleted event, otherwise it shows an error box, so listeners
' must subscribe before the download starts.
Imports System.Windows
Imports Common.VB.Dialogs

Public Class WebServerClient

    Public Shared Function UpLoadFile(pstrFileName As String, pstrAddress As String, pstrUser As String, pstrPassword As String) As Boolean

        Try
            My.Computer.Network.UploadFile(pstrFileName, pstrAddress, pstrUser, pstrPassword)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Shared Function DownLoadFile(pstrAddress As String, pstrFileName As String, pstrUser As String, pstrPassword As String, ByRef pstrDownloadInfo As String) As Boolean

        Try

            ' Waits up to 100000 ms for the connection and replaces any existing file at
            ' pstrFileName.
            My.Computer.Network.DownloadFile(pstrAddress, pstrFileName, pstrUser, pstrPassword, showUI:=False, connectionTimeout:=100000, overwrite:=True)
            pstrDownloadInfo = "Download erfolgreich (" & Date.Now.ToString("HH:mm:ss") & ")"
            Return True
        Catch ex As Exception
            pstrDownloadInfo = "Download fehlgeschlagen, Grund: " & ex.Message & ")"
            Return False
        End Try

    End Function

    Public Shared Sub DownLoadFileBackground(pstrAddress As String, pstrFileName As String, pstrUser As String, pstrPassword As String)

        Try

            Dim client As New System.Net.WebClient() With {
            .Credentials = New Net.NetworkCredential(pstrUser, pstrPassword)
        }

            AddHandler client.DownloadProgressChanged, AddressOf DownloadProgressChanged
            AddHandler client.DownloadFileCompleted, AddressOf DownloadFileCompleted

            Dim url As New System.Uri(pstrAddress)
            client.DownloadFileAsync(url, pstrFileName)

        Catch ex As Exception      ' e.g., URL invalid
            ' Only errors raised before the asynchronous download starts land here; transfer
            ' errors arrive in DownloadFileCompleted.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Shared Sub DownloadProgressChanged(sender As Object, e As Net.DownloadProgressChangedEventArgs)
    End Sub

    Public Shared Sub DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        Try

            If Not e.Cancelled AndAlso e.Error Is Nothing Then

                ' The completion arguments, not the WebClient, are passed as sender.
                RaiseEvent NotifyDownloadCompleted(e, EventArgs.Empty)

            Else
                Throw New Exception("folgender Fehler ist während des Download-Prozesses aufgetreten:" & vbNewLine & e.Error.Message)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Shared Event NotifyDownloadCompleted As EventHandler

End Class
