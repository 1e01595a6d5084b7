''' <summary>
''' Shared properties with no logic hold settings for the whole run: an action name, lists of
''' attachment and PDF file names and paths, input and output directories, single file paths and
''' names, a form-field format and a message-box flag.
''' </summary>
Public Class AppSettings

	Public Shared Property Action As String
	Public Shared Property AttachmentFileNames As String()
	Public Shared Property AttachmentFilePaths As String()
	Public Shared Property PdfFileNames As String()

	Public Shared Property InputDirectory As String
	Public Shared Property OutputDirectory As String
	Public Shared Property PdfFilePath As String
	Public Shared Property XmlFileName As String
	Public Shared Property FormFieldFormat As String
	Public Shared Property HtmlFilePath As String
	Public Shared Property PdfFileName As String
	Public Shared Property ShowMsgBoxes As Boolean
	Public Shared Property TextFileName As String
	Public Shared Property BackgroundFilePath As String
	Public Shared Property ZugferdXmlFilePath As String

End Class
