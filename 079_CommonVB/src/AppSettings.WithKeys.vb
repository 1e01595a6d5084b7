''' <summary>
''' Auslesen der Kommandozeilen-Argumente
''' </summary>
Public Class AppSettings

	''' <summary>
	''' Konstanten für den Zugriff auf die Kommandozeilen-Argumente in der App.Config
	''' </summary>
	Public Class Keys

		' Logging

		''' <remarks>
		''' Im Appconfig wird der Key mit "LogLevel" benannt, was mit NRConfig nicht kompatibel ist. Darum alle Kombinationen unterstützen.
		''' </remarks>
		Public Const LOGLEVEL As String = "LOGLEVEL"
		Public Const LOG_PATH As String = "LOG_PATH"
		Public Const LOG_NAME As String = "LOG_NAME"
		Public Const DELETE_DAYS As String = "DELETE_DAYS"

		' Allgemein
		Public Const Action As String = "Action"
		''' <summary>
		''' Argument names are matched against these strings ignoring case.
		''' </summary>
		Public Const InputDirectory As String = "InputDirectory"
		Public Const OutputDirectory As String = "OutputDirectory"
		Public Const PdfFilePath As String = "PdfFilePath"
		Public Const ShowMsgBoxes As String = "ShowMsgBoxes"

		' Anhänge in einem PDF aufzählen und exportieren
		Public Const AttachmentFilePaths As String = "AttachmentFilePaths"
		Public Const AttachmentFileNames As String = "AttachmentFileNames"

		' Formfelder in einem PDF-Formular auslesen
		Public Const XmlFileName As String = "XmlFileName"
		Public Const FormFieldFormat As String = "FormFieldFormat"

		' HTML in PDF konvertieren
		Public Const HtmlFilePath As String = "HtmlFilePath"
		Public Const PdfFileName As String = "PdfFileName"

		' PDF in Text konvertieren
		Public Const TextFileName As String = "TextFileName"

		' PDFs zusammenfügen
		Public Const PdfFileNames As String = "PdfFileNames"

		' PdfFile as Background of each page
		Public Const BackgroundFilePath As String = "BackgroundFilePath"

		' ZUGFeRD-PDF-Datei erzeugen
		Public Const ZugferdXmlFilePath As String = "ZugferdXmlFilePath"

	End Class
#Region "Allgemein"

	''' <summary>
	''' Shared fields hold one set of settings per process, and GetAppSettings overwrites all of
	''' them.
	''' </summary>
	Public Shared Action As String

	' Bei der Verarbeitung von mehreren PDF-Dateien das Quellverzeichnis
	Public Shared InputDirectory As String

	' Standard: Verzeichnis \Output
	Public Shared OutputDirectory As String

	' Pfad einer PDF-Datei
	Public Shared PdfFilePath As String

	' Anzeige von MsgBoxes. False ist wichtig für automatisierte Verarbeitungen
	Public Shared ShowMsgBoxes As Boolean

	''' <summary>
	''' Semicolon-separated on the command line. Never Nothing after GetAppSettings, but may hold
	''' empty entries.
	''' </summary>
	Public Shared AttachmentFilePaths As String()
	Public Shared AttachmentFileNames As String()

	Public Shared XmlFileName As String
	''' <summary>
	''' Kept as text; ExportFormFields parses it into FormFieldFormat. Defaults to "XFDF".
	''' </summary>
	Public Shared FormFieldFormat As String

	Public Shared HtmlFilePath As String
	Public Shared PdfFileName As String

	Public Shared TextFileName As String

	''' <summary>
	''' When empty, Merge takes every *.pdf file in InputDirectory.
	''' </summary>
	Public Shared PdfFileNames As String()

	Public Shared BackgroundFilePath As String

	Public Shared ZugferdXmlFilePath As String

#End Region 'Allgemein

End Class
