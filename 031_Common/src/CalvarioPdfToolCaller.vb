''' <summary>
''' Gets the plain text of a PDF by running an external PDF tool hidden with an export action and
''' waiting for it, then reading the text file it wrote into the temp folder. Failures end up in the
''' ByRef message with an empty string returned, and the Finally block removes the temp text file
''' either way.
''' </summary>
Public Class CalvarioPdfToolCaller
    Public Shared Function ExtractPdfText(ByVal pstrPdfFilePath As String, ByRef prefstrErrMsg As String) As String
        Dim strPdfText As String
        Dim strTextFilePath As String

        prefstrErrMsg = ""

        strTextFilePath = ""

        Try
            Dim strToolFilePath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Calvario\Client\Velvelor\Tools\CalvarioPdfTool\CalvarioPdfTool.exe")
            ' The trailing backslash is trimmed so the quoted OutputDirectory argument does not
            ' end in \" and swallow its closing quote.
            Dim strTextDirPath As String = System.IO.Path.GetTempPath().TrimEnd("\"c)
            Dim strTextFileName As String = System.IO.Path.GetFileNameWithoutExtension(pstrPdfFilePath) & ".txt"
            Dim strParams As String = String.Format("Action=ExportText PdfFilePath=""{0}"" OutputDirectory=""{1}"" TextFileName=""{2}""", pstrPdfFilePath, strTextDirPath, strTextFileName) & " ShowMsgBoxes=0"
            Dim lngExitCode As Integer

            Common.VB.Classes.ProcessHelper.StartProcess(strToolFilePath, strParams, True, lngExitCode, prefstrErrMsg, ProcessWindowStyle.Hidden, 0, False)

            strTextFilePath = System.IO.Path.Combine(strTextDirPath, strTextFileName)

            strPdfText = System.IO.File.ReadAllText(strTextFilePath)

            Return strPdfText
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            Return String.Empty
        Finally
            ' If the tool call throws, the path is still empty, File.Exists returns False and no
            ' deletion is tried.
            If System.IO.File.Exists(strTextFilePath) Then
                Common.VB.Classes.FileHelper.DeleteFile(strTextFilePath)
            End If
        End Try
    End Function
End Class
