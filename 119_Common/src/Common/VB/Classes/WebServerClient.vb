Imports System.IO
Imports Renci.SshNet
Imports Renci.SshNet.Sftp

Namespace Common.VB.Classes
    ''' <summary>
    ''' Downloads a file from an SFTP server (SSH.NET) in the background; SSHDownloadCompleted reports the end.
    ''' </summary>
    Public Class WebServerClient

        Public Event SSHDownloadCompleted As EventHandler(Of SftpDownloadAsyncResult)

        ''' <summary>
        ''' Starts downloading pstrServerDirectory/pstrFileName from pstrServer to pstrLocalPath. A failure to connect or
        ''' to start lands in pstrErrMsg; the local file is only kept when the download completed.
        ''' </summary>
        Public Sub SSHDownloadFileBackground(pstrFileName As String, pstrLocalPath As String, pstrServer As String, pstrServerDirectory As String,
                                             pstrUser As String, pstrPassword As String, ByRef pstrErrMsg As String)
            Dim sftp As SftpClient = Nothing
            Dim stream As FileStream = Nothing
            Dim ctxUI = Threading.SynchronizationContext.Current
            Try
                pstrErrMsg = ""
                sftp = New SftpClient(pstrServer, pstrUser, pstrPassword)
                sftp.Connect()
                Directory.CreateDirectory(Path.GetDirectoryName(pstrLocalPath))
                stream = File.Create(pstrLocalPath)
                Dim client = sftp, target = stream
                sftp.BeginDownloadFile(pstrServerDirectory.TrimEnd("/"c) & "/" & pstrFileName, stream,
                    Sub(ar)
                        Dim result = CType(ar, SftpDownloadAsyncResult)
                        Dim bolOk As Boolean = False
                        Try
                            client.EndDownloadFile(ar)
                            bolOk = Not result.IsDownloadCanceled
                        Catch ex As Exception
                            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
                        Finally
                            target.Dispose()
                            client.Dispose()
                            If Not bolOk Then File.Delete(pstrLocalPath)
                        End Try
                        ' raised on the thread that started the download (the window's), as WebClient does
                        If ctxUI Is Nothing Then
                            RaiseEvent SSHDownloadCompleted(Me, result)
                        Else
                            ctxUI.Post(Sub() RaiseEvent SSHDownloadCompleted(Me, result), Nothing)
                        End If
                    End Sub)
            Catch ex As Exception
                pstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                stream?.Dispose()
                sftp?.Dispose()
                If stream IsNot Nothing Then File.Delete(pstrLocalPath)
            End Try
        End Sub

    End Class
End Namespace
