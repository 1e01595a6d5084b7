' Fetches image data and voice-note files to the local disk and shows download progress in a WPF
' TextBlock. Download streams the Image column of a Bilder row to a file in fixed-size chunks,
' while DownloadPro loads the whole row and saves it again as an image. Both report failure
' through the ByRef error text and a False result. The two WebClient functions fetch files by
' name, one blocking and one asynchronous; the asynchronous one feeds ShowDownloadProgress and
' OnDownloadComplete, which in turn need InfoText to have been set first.
Imports System.IO
Imports System.ComponentModel
Imports System.Net
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs

<Obsolete>
Public Class Synchro
    ''' <summary>
    ''' Backing field of InfoText. It is shared by every call, so only one progress TextBlock can be
    ''' targeted at a time.
    ''' </summary>
    Private Shared _InfoText As TextBlock
    Public Shared Function Download(ByVal pstrFileName As String, ByVal pstrBildID As String, ByRef pstrError As String) As Boolean
        Dim lngBufferSize As Integer

        Dim objCN As System.Data.SqlClient.SqlConnection = Nothing
        Dim objDR As SqlDataReader = Nothing
        Dim objReaderch As BinaryWriter = Nothing
        Dim fs As FileStream = Nothing

        Try
            ' Any existing file is removed first, because OpenOrCreate below would otherwise leave
            ' old bytes past the end of a shorter new image.
            If File.Exists(pstrFileName) Then File.Delete(pstrFileName)
            objCN = New System.Data.SqlClient.SqlConnection(SynchroData.ConnectionStringWebServer)
            objCN.Open()

            Dim strSQL As String = "SELECT Zusatzinfo," & " Image" & " FROM Bilder" & " WHERE BildID = @BildID"
            Dim objCMD As New SqlCommand(strSQL, objCN)
            objCMD.Parameters.AddWithValue("@BildID", If(pstrBildID, String.Empty))
            lngBufferSize = 5000
            Dim bytearray(lngBufferSize - 1) As Byte
            Dim got As Long
            Dim start As Long = 0

            ' SequentialAccess streams the BLOB instead of buffering the whole row, which is why
            ' the data is pulled in pieces with GetBytes and columns must be read in order.
            ' Zusatzinfo at index 0 is skipped, and only index 1, Image, is read.
            objDR = objCMD.ExecuteReader(CommandBehavior.SequentialAccess)
            Do While objDR.Read()
                ' A stream is opened for each row, so if several rows match, each one writes again
                ' from the start of the same file.
                fs = New FileStream(pstrFileName, FileMode.OpenOrCreate, FileAccess.Write)
                objReaderch = New BinaryWriter(fs)
                start = 0
                ' Reset the starting byte for the new BLOB.
                got = objDR.GetBytes(1, start, bytearray, 0, lngBufferSize)
                ' A full buffer means more data may follow. For a 12000-byte image the reads
                ' return 5000, 5000 and 2000, and the last 2000 bytes are written after the loop.
                ' For exactly 10000 bytes the third read returns 0 and nothing more is written.
                Do While got = lngBufferSize
                    objReaderch.Write(bytearray)
                    objReaderch.Flush()
                    start = start + lngBufferSize
                    got = objDR.GetBytes(1, start, bytearray, 0, lngBufferSize)
                    ' Read the next buffer-size amount of data.
                Loop
                ' The last buffer. Write only the number of
                ' bytes that represent the rest of the BLOB.
                objReaderch.Write(bytearray, 0, CInt(got))

                objReaderch.Flush()
                objReaderch.Close()
                fs.Close()       'also close the FileStream object
            Loop
            objDR.Close()
            objCN.Close()
            ' Also returns True when no row matches the BildID, in which case no file is created.
            Return True
        Catch ex As Exception
            ' On failure the partly written file stays on disk; only the connection, reader,
            ' writer and stream are closed here.
            pstrError = ex.Message
            If Not IsNothing(objCN) AndAlso objCN.State = ConnectionState.Open Then
                objCN.Close()
            End If
            If Not IsNothing(objDR) AndAlso Not objDR.IsClosed Then
                objDR.Close()
            End If
            If Not IsNothing(objReaderch) Then
                objReaderch.Close()
            End If
            If Not IsNothing(fs) Then
                fs.Close()       'also close the FileStream object
            End If
            Return False
        End Try
    End Function
    Public Shared Function DownloadPro(ByVal pstrFileName As String, ByVal pstrBildID As String, ByRef pstrError As String) As Boolean
        Dim objCN As System.Data.SqlClient.SqlConnection = Nothing
        Try
            objCN = New System.Data.SqlClient.SqlConnection(SynchroData.ConnectionStringWebServer)
            objCN.Open()
            Dim strSQL As String = "SELECT Zusatzinfo," & " Image" & " FROM Bilder" & " WHERE BildID = @BildID"
            Dim objCMD As New System.Data.SqlClient.SqlDataAdapter(strSQL, objCN)
            objCMD.SelectCommand.Parameters.AddWithValue("@BildID", If(pstrBildID, String.Empty))
            Dim dstSet As New DataSet
            Dim iResult As Integer = objCMD.Fill(dstSet)
            ' Only the first row is used. With no row, nothing is saved and the function still
            ' returns True.
            If iResult > 0 Then
                Dim BImage() As Byte = dstSet.Tables(0).Rows(0)("Image")
                ' The bytes are decoded through System.Drawing and saved again under pstrFileName,
                ' so the file holds the re-encoded image rather than the stored bytes.
                Using objStream As New IO.MemoryStream(BImage), objImage As System.Drawing.Image = System.Drawing.Image.FromStream(objStream)
                    objImage.Save(pstrFileName)
                End Using
            End If
            Return True
        Catch ex As Exception
            pstrError = ex.Message
            Return False
        Finally
            ' This block runs on both success and failure, so the connection is closed on every
            ' path.
            If Not IsNothing(objCN) AndAlso objCN.State = ConnectionState.Open Then
                objCN.Close()
            End If
            objCN = Nothing
        End Try
    End Function

    Public Shared Function DownloadFilePro(ByVal pstrFileDownload As String, pstrFileDokumente As String) As Boolean
        Try
            Dim SpeichernAls As String = pstrFileDokumente               ' Lokaler Pfad

            Dim Request As New WebClient
            Request.DownloadFile("http://photo.example/Sprachnotizen/" & pstrFileDownload, SpeichernAls)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function _DownloadFile(ByVal pstrFileDownload As String, pstrFileDokumente As String) As Boolean
        Try
            Dim Request As New WebClient
            AddHandler Request.DownloadProgressChanged, AddressOf ShowDownloadProgress
            AddHandler Request.DownloadFileCompleted, AddressOf OnDownloadComplete
            ' Returns as soon as the download has started, so True says nothing about success. The
            ' outcome is reported only to OnDownloadComplete.
            Request.DownloadFileAsync(New Uri("http://www.webserver.example/Sprachnotizen/" & pstrFileDownload), pstrFileDokumente)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub ShowDownloadProgress(ByVal sender As Object, ByVal e As DownloadProgressChangedEventArgs)
        SetInfoText(e.ProgressPercentage.ToString & " Prozent")
    End Sub

    Public Shared Sub OnDownloadComplete(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        Try
            ' Errors from the asynchronous download surface here as a dialog, because
            ' _DownloadFile has already returned by this point.
            If Not e.Error Is Nothing Then
                CdMsgBox.ShowErr(e.Error, "", MessageBoxButton.OK)
            End If
            If e.Cancelled Then
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub RefreshInfoText()
        InfoText.UpdateLayout()
    End Sub
    Public Shared Sub SetInfoText(pstrInfoText As String)
        Try
            With Synchro.InfoText
                .Text = pstrInfoText
                ' Invoking on the TextBlock's dispatcher at Background priority blocks until
                ' higher-priority queued work, such as layout and rendering, has run. This way the
                ' new text is drawn before the caller continues.
                .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText),
                                   System.Windows.Threading.DispatcherPriority.Background, Nothing)
            End With
        Catch ex As Exception
            ' Also reached when InfoText was never set, because the With block then dereferences
            ' Nothing.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Public Shared Property InfoText As TextBlock
        Get
            Return _InfoText
        End Get
        Set(value As TextBlock)
            _InfoText = value
        End Set
    End Property
End Class
