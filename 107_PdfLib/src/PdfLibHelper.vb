' Shared file and unit helpers for the PDF classes. They build a free file name, delete files
' quietly or by age, clear the read-only attribute, and convert between points and screen pixels.
Imports System.IO

Class PdfLibHelper
    Public Shared Function CreateUniqueFilePath(ByVal pstrFilePath As String) As String
        Dim str As String = pstrFilePath
        Dim i As Integer = 0
        ' Adds a four-digit counter before the extension until neither a file nor a folder has
        ' that path. If report.pdf exists it tries report_0001.pdf, then report_0002.pdf, always
        ' building from the original name.
        Do While Directory.Exists(str) Or File.Exists(str)
            i += 1
            Dim strDir As String = Path.GetDirectoryName(pstrFilePath)
            Dim strFile As String = Path.GetFileNameWithoutExtension(pstrFilePath) & "_" & i.ToString("0000") & Path.GetExtension(pstrFilePath)
            str = Path.Combine(strDir, strFile)
        Loop
        Return str
    End Function
    ''' <summary>
    ''' Swallows any error and reports the outcome as True or False instead.
    ''' </summary>
    Public Shared Function DeleteFile(ByVal pstrFilePath As String) As Boolean
        Try
            File.Delete(pstrFilePath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes files matching the pattern whose last write time is older than maxFileAge. Returns
    ''' True only when the folder exists and no deletion failed. Otherwise the ByRef message names
    ''' the missing folder or lists the failed files, one per line.
    ''' </summary>
    Public Shared Function DeleteObsoleteFilesInDir(ByVal dir As String, ByVal maxFileAge As TimeSpan, ByVal fileSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
        Dim bolDone As Boolean = False
        prefstrErrMsg = ""
        Try
            If Directory.Exists(dir) = False Then
                prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbCrLf & dir
                Exit Try
            End If

            Dim files() As String = Directory.GetFiles(dir, fileSearchPattern)
            Dim strFilesFailed As String = ""
            For Each strFile As String In files
                If File.GetLastWriteTime(strFile) < DateTime.Now - maxFileAge Then
                    RemoveReadOnlyFlagFromFile(strFile)
                    If DeleteFile(strFile) = False Then strFilesFailed &= strFile & "|"
                End If
            Next
            ' Failed paths are collected with | separators. The trailing one is trimmed and the
            ' rest are turned into line breaks.
            strFilesFailed = strFilesFailed.TrimEnd.TrimEnd({"|"c})
            strFilesFailed = strFilesFailed.Replace("|", vbCrLf)
            If String.IsNullOrEmpty(strFilesFailed) = False Then
                prefstrErrMsg = "Folgende Dateien konnten nicht gelöscht werden:" & vbCrLf & strFilesFailed
                Exit Try
            End If
            prefstrErrMsg = ""
            bolDone = True
        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try
        Return bolDone
    End Function
    ''' <summary>
    ''' Assumes 72 points and 96 pixels per inch, so 36 points become 48 pixels.
    ''' </summary>
    Public Shared Function Point2Pixel(ByVal pdblPointVal As Double) As Double
        'Umrechnung von Punkten in Pixel
        Dim dblPixelVal As Double = pdblPointVal * 96 / 72
        Return dblPixelVal
    End Function
    ''' <summary>
    ''' The inverse conversion: 48 pixels become 36 points.
    ''' </summary>
    Public Shared Function Pixel2Point(ByVal pdblPixelVal As Double) As Double
        'Umrechnung von Pixel in Punkte:
        Dim dblPointVal As Double = pdblPixelVal * 72 / 96
        Return dblPointVal
    End Function
    Public Shared Sub RemoveReadOnlyFlagFromFile(ByVal pstrFilePath As String)
        'evaluate current attributes
        Dim attr = File.GetAttributes(pstrFilePath)
        ' Clears only the read-only bit and writes all other attributes back unchanged.
        If (attr And FileAttributes.ReadOnly) <> 0 Then
            'remove readonly
            File.SetAttributes(pstrFilePath, attr And Not FileAttributes.ReadOnly)
        End If
    End Sub
End Class
