' Converts an LL file to PDF or plain text by opening it as an evrilix.Reporting.PreviewFile and
' calling ConvertTo with a format string. Each conversion opens its own PreviewFile and closes and
' disposes it in Finally, even when ConvertTo throws.
Namespace Classes
  Public Class LLFileConverter

#Region " Methods "

    Public Shared Sub ConvertLLToPDFFile(ByVal pstrLLFilePath As String, pstrPDFFilePath As String, Optional pstrPDFParams As String = "")
      Dim strPDFParams As String = pstrPDFParams
      If strPDFParams Is Nothing Then strPDFParams = ""
      ' Adds PDF.Conformance=pdfa3u only when the caller gave no conformance entry, joined by ";"
      ' to any existing params: "X=1" becomes "X=1;PDF.Conformance=pdfa3u".
      If strPDFParams.Contains("PDF.Conformance=") = False Then
        If String.IsNullOrEmpty(strPDFParams) = False Then strPDFParams &= ";"
        strPDFParams &= "PDF.Conformance=pdfa3u"
      End If
      Dim ofrPrev As New evrilix.Reporting.PreviewFile(pstrLLFilePath)
      Try
        ofrPrev.ConvertTo(pstrPDFFilePath, "PDF;" & strPDFParams)
      Finally
        ofrPrev.Close()
        ofrPrev.Dispose()
        ofrPrev = Nothing
      End Try
    End Sub

    Public Shared Sub ConvertLLToTextFile(ByVal pstrLLFilePath As String, pstrTextFilePath As String)
      Dim ofrPrev As New evrilix.Reporting.PreviewFile(pstrLLFilePath)
      Try
        ofrPrev.ConvertTo(pstrTextFilePath, "TXT")
      Finally
        ofrPrev.Close()
        ofrPrev.Dispose()
        ofrPrev = Nothing
      End Try
    End Sub

#End Region ' Methods

  End Class

End Namespace
