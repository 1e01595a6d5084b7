' Converts an LL file to a PDF or text file by running LLToPDFConverter.exe from the application's
' own folder, hidden, and waiting for it to end. The two methods differ only in naming the target
' as PDFFilePath or TextFilePath; each returns True only when no error message was reported and
' the exit code is 0, and turns exceptions into the ByRef message.
Namespace Classes
    Public Class LLFileConverter

        Public Shared Function ConvertLLToPDFFile(ByVal pstrLLFilePath As String, ByVal pstrPDFFilePath As String, ByRef prefstrErrMsg As String) As Boolean
            prefstrErrMsg = ""

            Try
                Dim strConverterPath As String = System.IO.Path.GetDirectoryName(Common.VB.Classes.PathHelper.GetAppFilePath()) & "\LLToPDFConverter.exe"
                Dim strParams As String = "LLFilePath=""" & pstrLLFilePath & """ PDFFilePath=""" & pstrPDFFilePath & """"
                Dim intExitCode As Integer = 0

                Common.VB.Classes.ProcessHelper.StartProcess(strConverterPath, strParams, True, intExitCode, prefstrErrMsg, ProcessWindowStyle.Hidden, 0, False)

                ' Both conditions must hold: exit code 1 with an empty message still returns
                ' False, as does exit code 0 with a message.
                Return String.IsNullOrEmpty(prefstrErrMsg) And intExitCode = 0
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
                Return False
            End Try
        End Function

        Public Shared Function ConvertLLToTextFile(ByVal pstrLLFilePath As String, ByVal pstrTextFilePath As String, ByRef prefstrErrMsg As String) As Boolean
            prefstrErrMsg = ""

            Try
                Dim strConverterPath As String = System.IO.Path.GetDirectoryName(Common.VB.Classes.PathHelper.GetAppFilePath()) & "\LLToPDFConverter.exe"
                Dim strParams As String = "LLFilePath=""" & pstrLLFilePath & """ TextFilePath=""" & pstrTextFilePath & """"
                Dim intExitCode As Integer = 0

                Common.VB.Classes.ProcessHelper.StartProcess(strConverterPath, strParams, True, intExitCode, prefstrErrMsg, ProcessWindowStyle.Hidden, 0, False)

                Return String.IsNullOrEmpty(prefstrErrMsg) And intExitCode = 0
            Catch ex As Exception
                prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
                Return False
            End Try
        End Function
    End Class
End Namespace
