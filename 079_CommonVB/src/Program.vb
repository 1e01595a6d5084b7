' Serves as the command-line entry point of the PDF tool. Main registers the Syncfusion license,
' then has GetAppSettings turn name=value arguments into the shared AppSettings fields. It passes
' the message-box flag on to DialogService, parses the Action name and dispatches to one handler
' per action. Each handler checks its parameters in a fixed order, reports the first failure
' through DialogService and returns -1, creates the output folder where needed, and hands the PDF
' work to PdfWorker. Main and every handler catch exceptions, report them with the last recorded
' step text and return -1, so Main's integer serves as the process exit code.
Imports System.Runtime.CompilerServices
Imports Syncfusion.Licensing

''' <summary>
''' Startmodul für die Anwendung
''' </summary>
Friend Module Program

	''' <summary>
	''' Checks run in this order: the PDF path is set, the PDF file exists, and at least one
	''' attachment path is given. The first check that fails is reported and ends the call with -1.
	''' </summary>
	Private Function AddAttachmentsToPDF(pstrPdfFilePath As String, parrAttachmentFilePaths As String()) As Integer

		' strStep holds the text of the current phase. Each phase sets it before starting, so the
		' Catch block can name the phase that threw, with "Fehler beim" in front.
		Dim strStep As String = ""

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			If String.IsNullOrEmpty(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'PdfFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				' -1 is the failure code shared by all handlers, and Main returns it unchanged as
				' the exit code.
				Return -1

			ElseIf Not IO.File.Exists(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"PDF-Dateipfad {pstrPdfFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf parrAttachmentFilePaths.Length = 0 Then
				' This branch is reached when AttachmentFilePaths was not supplied. GetAppSettings
				' then leaves an empty array rather than Nothing, so reading Length is safe when
				' called from Main.
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'AttachmentFileNames' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			'-----------------------------------------------------------
			' Dateien in die PDF-Datei einfügen
			'-----------------------------------------------------------
			strStep = $"Einfügen von Dateien in die PDF-Datei {pstrPdfFilePath}"
			' The worker receives the paths exactly as they were split from the semicolon list.
			PdfWorker.AddAttachments(pstrPdfFilePath, parrAttachmentFilePaths)

			' 0 means success, and it is returned only when the worker finished without throwing.
			Return 0
		Catch ex As Exception
			' For example, if the worker throws, the extra info reads "Fehler beim Einfügen von
			' Dateien in die PDF-Datei C:\a.pdf", because strStep was set just before the call.
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Checks run in this order: the PDF path is set, the PDF exists, the ZUGFeRD XML path is set,
	''' the XML file exists, and the attachment list is not empty. At least one attachment is
	''' therefore required before the worker runs.
	''' </summary>
	Private Function CreateZugferdPdf(pstrPdfFilePath As String, pstrZugferdXmlFilePath As String, parrAttachmentFilePaths As String()) As Integer

		Dim strStep As String = ""

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			If String.IsNullOrEmpty(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'PdfFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf Not IO.File.Exists(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"PDF-Dateipfad {pstrPdfFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrZugferdXmlFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'ZugferdXmlFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf Not IO.File.Exists(pstrZugferdXmlFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"ZUGFeRDXML-Dateipfad {pstrZugferdXmlFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf parrAttachmentFilePaths.Length = 0 Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'AttachmentFilePaths' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			'-----------------------------------------------------------
			' Erstellung der ZUGFeRD-PDF-Datei
			'-----------------------------------------------------------
			strStep = $"Erstellen einer ZUGFeRD-PDF-Datei {pstrPdfFilePath}"
			' All three inputs are passed through unchanged, and a missing exception is the only
			' sign of success.
			PdfWorker.CreateZugferdPdf(pstrPdfFilePath, pstrZugferdXmlFilePath, parrAttachmentFilePaths)

			Return 0
		Catch ex As Exception
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Unlike the other export handlers, this one treats OutputDirectory as optional and does not
	''' check the attachment name list. An empty array therefore reaches PdfWorker as it is.
	''' </summary>
	Private Function ExportAttachments(pstrPdfFilePath As String, pstrOutputDirectory As String, parrAttachmentFileNames As String()) As Integer

		Dim strStep As String = ""

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			If String.IsNullOrEmpty(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'PdfFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf Not IO.File.Exists(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"PDF-Dateipfad {pstrPdfFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			'-----------------------------------------------------------
			' Zielverzeichnis erstellen
			'-----------------------------------------------------------
			strStep = $"Erstellen des Ausgabeverzeichnisses {pstrOutputDirectory}"
			' The folder is created only when a value was given. With an empty OutputDirectory,
			' the empty string goes straight to the worker.
			If Not String.IsNullOrEmpty(pstrOutputDirectory) AndAlso Not IO.Directory.Exists(pstrOutputDirectory) Then
				IO.Directory.CreateDirectory(pstrOutputDirectory)
			End If

			'-----------------------------------------------------------
			' Anhänge aus dem PDF-Dokument extrahieren
			'-----------------------------------------------------------
			strStep = $"Extrahieren des Dateianhangs aus der PDF-Datei {pstrPdfFilePath}"
			' The worker's own integer result becomes this handler's result, and through Main the
			' exit code, instead of a fixed 0.
			Return PdfWorker.ExportAttachments(pstrPdfFilePath, pstrOutputDirectory, parrAttachmentFileNames)

		Catch ex As Exception
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try
	End Function

	''' <summary>
	''' This handler requires an existing PdfFilePath, an OutputDirectory and an XmlFileName. The
	''' format is not a parameter: it is read from AppSettings.FormFieldFormat, which GetAppSettings
	''' defaults to "XFDF".
	''' </summary>
	Private Function ExportFormFields(pstrPdfFilePath As String, pstrOutputDirectory As String, pstrXmlFileName As String) As Integer

		Dim strStep As String = ""

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			If String.IsNullOrEmpty(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'PdfFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf Not IO.File.Exists(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"PDF-Dateipfad {pstrPdfFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrOutputDirectory) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'OutputDirectory' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrXmlFileName) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'XmlFileName' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			' Format der Formfelder
			Dim enuFormFieldFormat As FormFieldFormat
			' This Enum.TryParse overload is case-sensitive, so "FDF" yields FormFieldFormat.FDF
			' while "fdf" fails with -1. Numeric text is also accepted, so "1" parses as XFDF.
			' strStep still reads "Prüfen der Parameter" at this point.
			If Not System.Enum.TryParse(AppSettings.FormFieldFormat, enuFormFieldFormat) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Ungültiger Wert für Parameter 'FormFieldFormat': {AppSettings.FormFieldFormat}",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			'-----------------------------------------------------------
			' Zielverzeichnis erstellen
			'-----------------------------------------------------------
			strStep = $"Erstellen des Ausgabeverzeichnisses {pstrOutputDirectory}"
			' Directory.CreateDirectory also creates any missing parent folders. The existence
			' check only skips the call when the folder is already there.
			If Not IO.Directory.Exists(pstrOutputDirectory) Then
				IO.Directory.CreateDirectory(pstrOutputDirectory)
			End If

			'-----------------------------------------------------------
			' Holen der Fields aus dem PDF-Dokument
			'-----------------------------------------------------------
			strStep = $"Auslesen der Form-Felder aus der PDF-Datei {pstrPdfFilePath}"
			' The parsed enum value goes to the worker, not the raw setting string.
			PdfWorker.ExportFormFields(pstrPdfFilePath, pstrOutputDirectory, pstrXmlFileName, enuFormFieldFormat)

			Return 0
		Catch ex As Exception
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Checks run in this order: the HTML path is set, the HTML file exists, OutputDirectory is
	''' set, and PdfFileName is set. The folder and the PDF file name are then handed to the worker
	''' as separate arguments.
	''' </summary>
	Private Function ExportHTMLToPDF(pstrHTMLFilePath As String, pstrOutputDirectory As String, pstrPDFFileName As String) As Integer

		Dim strStep As String = ""

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			If String.IsNullOrEmpty(pstrHTMLFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'HTMLFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf Not IO.File.Exists(pstrHTMLFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"HTML-Dateipfad {pstrHTMLFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrOutputDirectory) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'OutputDirectory' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrPDFFileName) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'PDFFileName' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			'-----------------------------------------------------------
			' Zielverzeichnis erstellen
			'-----------------------------------------------------------
			strStep = $"Erstellen des Ausgabeverzeichnisses {pstrOutputDirectory}"
			' The folder is created before conversion, so the worker can write into it even when
			' it did not exist beforehand.
			If Not IO.Directory.Exists(pstrOutputDirectory) Then
				IO.Directory.CreateDirectory(pstrOutputDirectory)
			End If

			'-----------------------------------------------------------
			' Konvertierung der HTML-Datei in eine PDF-Datei
			'-----------------------------------------------------------
			strStep = $"Konvertieren der HTML-Datei nach PDF {pstrHTMLFilePath}"
			' Success is signalled only by this call returning without an exception, after which 0
			' is returned.
			PdfWorker.ConvertHtmlToPdf(pstrHTMLFilePath, pstrOutputDirectory, pstrPDFFileName)

			Return 0
		Catch ex As Exception
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try
	End Function

	''' <summary>
	''' This handler follows the same pattern as the HTML export: the source PDF must exist and the
	''' folder and text file name must be non-empty. The folder is created if absent, and then the
	''' conversion runs.
	''' </summary>
	Private Function ExportText(pstrPdfFilePath As String, pstrOutputDirectory As String, pstrTextFileName As String) As Integer

		Dim strStep As String = ""

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			If String.IsNullOrEmpty(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'PdfFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf Not IO.File.Exists(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"PDF-Dateipfad {pstrPdfFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrOutputDirectory) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'OutputDirectory' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrTextFileName) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'TextFileName' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			'-----------------------------------------------------------
			' Zielverzeichnis erstellen
			'-----------------------------------------------------------
			strStep = $"Erstellen des Ausgabeverzeichnisses {pstrOutputDirectory}"
			If Not IO.Directory.Exists(pstrOutputDirectory) Then
				IO.Directory.CreateDirectory(pstrOutputDirectory)
			End If

			'-----------------------------------------------------------
			' Konvertierung der PDF-Datei in eine Text-Datei
			'-----------------------------------------------------------
			strStep = $"Konvertieren der PDF-Datei ins Text-Format {pstrPdfFilePath}"
			' Named arguments bind each value to the worker parameter of the same name,
			' independent of position.
			PdfWorker.ConvertPdfToText(
				pstrPdfFilePath:=pstrPdfFilePath,
				pstrOutputDirectory:=pstrOutputDirectory,
				pstrTextFileName:=pstrTextFileName)

			Return 0
		Catch ex As Exception
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try
	End Function

	''' <summary>
	''' Einlesen und zuweisen des Kommandozeilenparameter
	''' </summary>
	''' <returns>True, wenn Parameter gelesen wurden</returns>
	Private Function GetAppSettings(parrCmdLineArgs As String()) As Boolean

		' Deklarationen
		Dim dicCmdLineArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
		' strValue is reused as the output target of every TryGetValue below. It is read only
		' after a lookup has succeeded.
		Dim strValue As String = ""

		'-----------------------------------------------------------
		' Kommandozeilenparameter in ein Dictionary schreiben
		'-----------------------------------------------------------
		For intIdx = 0 To parrCmdLineArgs.Length - 1

			' =-Zeichen suchen
			Dim strCmdLineArg As String = parrCmdLineArgs(intIdx)
			' Only the first "=" separates name from value, so "PdfFilePath=C:\x=y.pdf" gives the
			' name "PdfFilePath" and the value "C:\x=y.pdf". Names are compared case-insensitively
			' with the invariant culture, so "pdffilepath" matches Keys.PdfFilePath. A name given
			' twice in any casing makes Add throw ArgumentException, which Main's Catch reports
			' before returning -1.
			Dim intParamPos As Integer = strCmdLineArg.IndexOf("=")

			' Name und Wert extrahieren
			Dim strName As String = If(intParamPos < 0, strCmdLineArg, strCmdLineArg.Substring(0, intParamPos))
			' An argument without "=", such as "ShowMsgBoxes", is stored with an empty value and
			' still counts as present in the lookups below.
			Dim strVal As String = If(intParamPos < 0, "", strCmdLineArg.Substring(intParamPos + 1))

			' Dictionary befüllen
			dicCmdLineArgs.Add(strName, strVal)
		Next

		'-----------------------------------------------------------
		' Kommandozeilenparameter dem Objekt AppSettings zuweisen
		'-----------------------------------------------------------

		' Allgemein
		AppSettings.Action = ""
		' Each setting is first reset to its default and overwritten only if its key was supplied,
		' so nothing from an earlier call survives.
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.Action, strValue) Then AppSettings.Action = strValue
		AppSettings.PdfFilePath = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.PdfFilePath, strValue) Then AppSettings.PdfFilePath = strValue
		AppSettings.InputDirectory = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.InputDirectory, strValue) Then AppSettings.InputDirectory = strValue
		AppSettings.OutputDirectory = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.OutputDirectory, strValue) Then AppSettings.OutputDirectory = strValue
		AppSettings.AttachmentFilePaths = {}
		' List values are split on ";" without trimming. "a.pdf;b.pdf" gives two entries, and a
		' trailing ";" adds an empty entry. An absent key leaves an empty array, never Nothing.
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.AttachmentFilePaths, strValue) Then AppSettings.AttachmentFilePaths = strValue.Split(";"c)
		AppSettings.AttachmentFileNames = {}
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.AttachmentFileNames, strValue) Then AppSettings.AttachmentFileNames = strValue.Split(";"c)
		AppSettings.PdfFileNames = {}
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.PdfFileNames, strValue) Then AppSettings.PdfFileNames = strValue.Split(";"c)
		AppSettings.XmlFileName = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.XmlFileName, strValue) Then AppSettings.XmlFileName = strValue
		' XFDF is the default when the key is absent. "FormFieldFormat=" replaces it with an empty
		' string, which later fails Enum.TryParse in ExportFormFields.
		AppSettings.FormFieldFormat = "XFDF"
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.FormFieldFormat, strValue) Then AppSettings.FormFieldFormat = strValue
		AppSettings.HtmlFilePath = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.HtmlFilePath, strValue) Then AppSettings.HtmlFilePath = strValue
		AppSettings.PdfFileName = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.PdfFileName, strValue) Then AppSettings.PdfFileName = strValue
		AppSettings.TextFileName = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.TextFileName, strValue) Then AppSettings.TextFileName = strValue
		AppSettings.BackgroundFilePath = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.BackgroundFilePath, strValue) Then AppSettings.BackgroundFilePath = strValue
		AppSettings.ZugferdXmlFilePath = ""
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.ZugferdXmlFilePath, strValue) Then AppSettings.ZugferdXmlFilePath = strValue

		AppSettings.ShowMsgBoxes = True
		' Only the exact value "0" turns the flag off. An empty value, "false" or "no" all leave
		' ShowMsgBoxes True.
		If dicCmdLineArgs.TryGetValue(AppSettings.Keys.ShowMsgBoxes, strValue) Then AppSettings.ShowMsgBoxes = Not String.Equals(strValue, "0")
		' Parsing problems surface as exceptions rather than as a False result.
		Return True
	End Function

	''' <summary>
	''' Hauptprogramm
	''' </summary>
	Public Function Main(parrCmdLineArgs As String()) As Integer

		Dim strStep As String = String.Empty

		' License registration comes first, so it precedes every PdfWorker call that the dispatch
		' below can reach.
		Try

			' Registration von Syncfusion
			SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")

			'-----------------------------------------------------------
			' Einlesen und Prüfen der Kommandozeilenparameter
			'-----------------------------------------------------------
			strStep = "Einlesen der Kommandozeilenparamenter"
			' Parsing must finish before anything reads AppSettings. Exceptions raised here, such
			' as a duplicate argument name, reach the Catch below with strStep set to "Einlesen
			' der Kommandozeilenparamenter".
			If Not GetAppSettings(parrCmdLineArgs) Then Return -1
			' The flag is handed over right after parsing, so every later dialog call, including
			' the parameter errors below, happens after the service has received it.
			DialogService.Instance.ShowMsgBoxes = AppSettings.ShowMsgBoxes

			'-----------------------------------------------------------
			' allgemeine Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der allgemeinen Parameter"
			' GetAppSettings resets Action to an empty string, so this check covers both a missing
			' key and "Action=". A missing Action is reported apart from an invalid one.
			If String.IsNullOrEmpty(AppSettings.Action) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter ""Action"" fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			End If

			Dim enuAction As Action
			' Without ignoreCase the exact member name is needed, so "Merge" works but "merge" is
			' rejected. Numbers parse too: "6" becomes Action.Merge, while "42" parses to an
			' undefined value that falls through to Case Else.
			If Not System.Enum.TryParse(AppSettings.Action, enuAction) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Ungültiger Wert für Parameter ""Action"": {AppSettings.Action}",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			'-----------------------------------------------------------
			' Funktion ausführen
			'-----------------------------------------------------------
			strStep = "Ausführen der Aktion"
			' Each case reads only the settings its handler needs and returns that handler's
			' result directly as the exit code.
			Select Case enuAction

				Case Action.ExportAttachments
					Return ExportAttachments(AppSettings.PdfFilePath, AppSettings.OutputDirectory, AppSettings.AttachmentFileNames)

				Case Action.ExportHtmlToPdf
					Return ExportHTMLToPDF(AppSettings.HtmlFilePath, AppSettings.OutputDirectory, AppSettings.PdfFileName)

				Case Action.ExportFormFields
					Return ExportFormFields(AppSettings.PdfFilePath, AppSettings.OutputDirectory, AppSettings.XmlFileName)

				Case Action.ExportText
					Return ExportText(AppSettings.PdfFilePath, AppSettings.OutputDirectory, AppSettings.TextFileName)

				Case Action.SetBackgroundPage
					' The argument order here is PDF path, background file, output folder, which
					' matches SetPageAsBackground's signature and differs from the export
					' handlers.
					Return SetPageAsBackground(AppSettings.PdfFilePath, AppSettings.BackgroundFilePath, AppSettings.OutputDirectory)

				Case Action.AddAttachmentsToPdf
					Return AddAttachmentsToPDF(AppSettings.PdfFilePath, AppSettings.AttachmentFilePaths)

				Case Action.Merge
					' PdfFilePath is the target file of the merge, not a source. The sources come
					' from InputDirectory and PdfFileNames.
					Return Merge(AppSettings.PdfFilePath, AppSettings.InputDirectory, AppSettings.PdfFileNames)

				Case Action.CreateZugferdPdf
					' The attachment list is the same AttachmentFilePaths setting that
					' AddAttachmentsToPdf reads.
					Return CreateZugferdPdf(AppSettings.PdfFilePath, AppSettings.ZugferdXmlFilePath, AppSettings.AttachmentFilePaths)

				Case Else
					' This is reached for values that parse but match no case, such as a numeric
					' Action outside 0 to 7. The exception is caught below like any other error.
					Throw New NotImplementedException(String.Format("Funktion {0} wurde nicht implementiert.", AppSettings.Action))

			End Select

		Catch ex As Exception
			' Any exception is mapped to -1 after ShowErr has reported the step that was running.
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Sources are InputDirectory combined with each file name. When no names are given, the names
	''' come from a scan of that folder.
	''' </summary>
	Private Function Merge(pstrPdfFilePath As String, pstrInputDirectory As String, Optional parrPdfFileNames As String() = Nothing) As Integer

		' Deklarationen
		Dim strStep As String = String.Empty

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			' When no names were supplied, Directory.GetFiles lists "*.pdf" in InputDirectory and
			' only the file names are kept, so "C:\in\a.pdf" becomes "a.pdf". This matters because
			' every name is combined with InputDirectory again later. With a blank InputDirectory
			' the list stays empty.
			If IsNothing(parrPdfFileNames) Or (parrPdfFileNames.Length = 0) Then parrPdfFileNames = If(String.IsNullOrWhiteSpace(pstrInputDirectory), New String() {}, Array.ConvertAll(Of String, String)(IO.Directory.GetFiles(pstrInputDirectory, searchPattern:="*.pdf"), Function(strFile) IO.Path.GetFileName(strFile)))
			For Each strPdfFileName As String In parrPdfFileNames
				' Path.Combine("C:\in", "a.pdf") checks "C:\in\a.pdf". A rooted name such as
				' "D:\x\b.pdf" is used as it is, because Combine discards the folder. The first
				' missing file ends the call with -1.
				If Not IO.File.Exists(IO.Path.Combine(pstrInputDirectory, strPdfFileName)) Then
					DialogService.Instance.ShowMsg(
									 pstrMessageBoxText:=$"PDF-Dateipfad {IO.Path.Combine(pstrInputDirectory, strPdfFileName)} nicht gefunden.",
						 pstrCaption:="CodexPdfTool",
						 penuButton:=Common.VB.Interfaces.MsgButton.OK,
						 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
					Return -1

				End If
			Next

			' These checks run after the file loop. With a blank InputDirectory and no names the
			' loop has nothing to check, so the missing folder is reported here.
			If String.IsNullOrWhiteSpace(pstrInputDirectory) Then
				DialogService.Instance.ShowMsg(
								 pstrMessageBoxText:=$"Parameter-Prüfung: ""InputDirectory"" fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf parrPdfFileNames.Length = 0 Then
				' This branch is reached when the folder scan on the earlier line found no "*.pdf"
				' file.
				DialogService.Instance.ShowMsg(
								 pstrMessageBoxText:=$"Parameter-Prüfung: Ordner {pstrInputDirectory} enthält keine PDF-Dateien.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrWhiteSpace(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
								 pstrMessageBoxText:=$"Parameter-Prüfung: ""PdfFilePath"" fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			End If

			' Zielverzeichnis erstellen
			Dim strOutputDirectory As String = IO.Path.GetDirectoryName(pstrPdfFilePath)

			' The output folder is the directory part of the target path, so "C:\out\m.pdf" gives
			' "C:\out". A bare file name gives an empty string, and then nothing is created.
			strStep = $"Erstellen des Ausgabeverzeichnisses {strOutputDirectory}"
			If Not String.IsNullOrEmpty(strOutputDirectory) AndAlso Not IO.Directory.Exists(strOutputDirectory) Then
				IO.Directory.CreateDirectory(strOutputDirectory)
			End If

			'-----------------------------------------------------------
			' Zusammenfügen der PDF-Dateien
			'-----------------------------------------------------------
			strStep = "Zusammenfügen der PDF-Dateien"
			' The worker gets the target path, the folder and the file names in array order. With
			' a folder scan, that order is the one returned by Directory.GetFiles.
			PdfWorker.Merge(pstrPdfFilePath, pstrInputDirectory, parrPdfFileNames)

			' 0 is returned only after the worker has completed without throwing.
			Return 0
		Catch ex As Exception
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Checks run in this order: PdfFilePath is set, the PDF exists, OutputDirectory is set, and
	''' BackgroundFilePath is set. The first check that fails ends the call with -1.
	''' </summary>
	Private Function SetPageAsBackground(pstrPdfFilePath As String, pstrBackgroundFilePath As String, pstrOutputDirectory As String) As Integer

		Dim strStep As String = ""

		Try

			'-----------------------------------------------------------
			' Parameter prüfen
			'-----------------------------------------------------------
			strStep = "Prüfen der Parameter"
			If String.IsNullOrEmpty(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'PdfFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf Not IO.File.Exists(pstrPdfFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"PDF-Dateipfad {pstrPdfFilePath} nicht gefunden.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrOutputDirectory) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'OutputDirectory' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1

			ElseIf String.IsNullOrEmpty(pstrBackgroundFilePath) Then
				DialogService.Instance.ShowMsg(
						 pstrMessageBoxText:=$"Parameter-Prüfung: Parameter 'BackgroundFilePath' fehlt.",
					 pstrCaption:="CodexPdfTool",
					 penuButton:=Common.VB.Interfaces.MsgButton.OK,
					 penuIcon:=Common.VB.Interfaces.MsgImage.Error)
				Return -1
			End If

			' Zielverzeichnis erstellen
			strStep = $"Erstellen des Ausgabeverzeichnisses {pstrOutputDirectory}"
			' The folder is created before either worker runs, so both receive an existing output
			' folder.
			If Not IO.Directory.Exists(pstrOutputDirectory) Then
				IO.Directory.CreateDirectory(pstrOutputDirectory)
			End If

			'-----------------------------------------------------------
			' Setzen des Hintergrundes in einer PDF-Datei
			'-----------------------------------------------------------
			strStep = $"Setze Hintergrund in PDF {pstrPdfFilePath}"
			' The worker is chosen by the background file's extension, upper-cased first so ".pdf"
			' and ".Pdf" both match ".PDF". Only ".PDF" and ".JPG" select a worker; ".jpeg"
			' matches neither case.
			Select Case IO.Path.GetExtension(pstrBackgroundFilePath).ToUpper
				Case ".PDF"
					PdfWorker.SetPageAsBackgroundPDF(pstrPdfFilePath, pstrBackgroundFilePath, pstrOutputDirectory)
				Case ".JPG"
					PdfWorker.SetPageAsBackgroundJPG(pstrPdfFilePath, pstrBackgroundFilePath, pstrOutputDirectory)
			End Select

			Return 0
		Catch ex As Exception
			' Exceptions from either worker are reported with the step "Setze Hintergrund in PDF"
			' plus the path, and the call returns -1.
			DialogService.Instance.ShowErr(pEx:=ex, pstrExtraInfo:=$"Fehler beim {strStep}", penuButton:=Common.VB.Interfaces.MsgButton.OK)
			Return -1
		End Try
	End Function

End Module
