' Holds the command-line settings as shared properties, filled by Program.GetAppSettings and read
' by Main during conversion.
Namespace Classes
  Public Class AppSettings

#Region " Properties "

    Public Shared Property LLFilePath As String = ""

    Public Shared Property PDFFilePath As String = ""

    Public Shared Property PDFParams As String = ""

    Public Shared Property TextFilePath As String = ""

#End Region ' Properties

  End Class
End Namespace
