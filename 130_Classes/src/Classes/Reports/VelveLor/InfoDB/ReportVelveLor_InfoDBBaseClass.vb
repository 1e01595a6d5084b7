' Provides the shared parameter handling and printing for PDF-form reports over one InfoDB area,
' which each derived class chooses through Bereich. Init copies database settings and layout
' options from a string dictionary into nullable fields. ValidateParams rejects the run if a
' required option was absent or unparsable. Print then generates a temporary PDF form and XML data
' file from those options before calling the base printing. The public properties read unset
' fields as 0 or False, so only the fields show whether an option was given. Print uses the
' DataAccess that Init creates, so Init must run first.
Namespace Classes.Reports.VelveLor.InfoDB


	''' <summary>
	''' Basisklasse für ReportVelveLor_InfoDB
	''' </summary>
	Public MustInherit Class ReportVelvelor_InfoDBBaseClass
		Inherits PDFFormReportBaseClass

		Protected Sub New()
		End Sub


		#Region "Properties"

		#Region "Public Properties"

		Public Property BeschriftungsBreite() As Integer
			Get
				' Return Nothing from an Integer property yields 0, so an unset width reads as 0
				' here; ValidateParams therefore checks the field, not this property.
				If Not _BeschriftungsBreite.HasValue Then Return Nothing
				Return _BeschriftungsBreite.Value
			End Get
			Set(ByVal Value As Integer)
				_BeschriftungsBreite = Value
			End Set
		End Property

		''' <summary>
		''' Replaced by a new instance on every Init, then passed to both the PDF form creator and
		''' the XML writer in Print.
		''' </summary>
		Public Property DataAccess As Global.Common.VB.Classes.DataAccess

		Public Property Druckdatum() As Boolean
			Get
				If Not _Druckdatum.HasValue Then Return Nothing
				Return _Druckdatum.Value
			End Get
			Set(ByVal Value As Boolean)
				_Druckdatum = Value
			End Set
		End Property

		''' <summary>
		''' Selects the InfoDB area that Print passes to the PDF form creator and to the XML field
		''' definition.
		''' </summary>
		Public MustOverride ReadOnly Property Bereich() As Global.Common.VB.Data.Entities.EnumInfoDBBereich

		''' <summary>
		''' Every run needs a company number; Init copies FirmenNr into the new DataAccess.
		''' </summary>
		Public Overrides ReadOnly Property FirmenNrRequired() As Boolean
			Get
				Return True
			End Get
		End Property

		Public Property KopfzeilenHoehe() As Integer
			Get
				If Not _KopfzeilenHoehe.HasValue Then Return Nothing
				Return _KopfzeilenHoehe.Value
			End Get
			Set(ByVal Value As Integer)
				_KopfzeilenHoehe = Value
			End Set
		End Property

		Public Property KopfzeilenSpaltenAnzahl() As Integer
			Get
				If Not _KopfzeilenSpaltenAnzahl.HasValue Then Return Nothing
				Return _KopfzeilenSpaltenAnzahl.Value
			End Get
			Set(ByVal Value As Integer)
				_KopfzeilenSpaltenAnzahl = Value
			End Set
		End Property

		Public Property LinkerRand() As Integer
			Get
				If Not _LinkerRand.HasValue Then Return Nothing
				Return _LinkerRand.Value
			End Get
			Set(ByVal Value As Integer)
				_LinkerRand = Value
			End Set
		End Property

		Public Property Nr() As String

		Public Property ObererRand() As Integer
			Get
				If Not _ObererRand.HasValue Then Return Nothing
				Return _ObererRand.Value
			End Get
			Set(ByVal Value As Integer)
				_ObererRand = Value
			End Set
		End Property

		Public Property Querformat() As Boolean
			Get
				If Not _Querformat.HasValue Then Return Nothing
				Return _Querformat.Value
			End Get
			Set(ByVal Value As Boolean)
				_Querformat = Value
			End Set
		End Property

		Public Property RechterRand() As Integer
			Get
				If Not _RechterRand.HasValue Then Return Nothing
				Return _RechterRand.Value
			End Get
			Set(ByVal Value As Integer)
				_RechterRand = Value
			End Set
		End Property

		''' <summary>
		''' Not required because Print creates a temporary PDF form whenever ReportFile is empty.
		''' </summary>
		Public Overrides ReadOnly Property ReportFileRequired() As Boolean
			Get
				Return False
			End Get
		End Property

		Public Property Schriftgroesse() As Integer
			Get
				If Not _Schriftgroesse.HasValue Then Return Nothing
				Return _Schriftgroesse.Value
			End Get
			Set(ByVal Value As Integer)
				_Schriftgroesse = Value
			End Set
		End Property

		Public Property Seitenzaehler() As Boolean
			Get
				If Not _Seitenzaehler.HasValue Then Return Nothing
				Return _Seitenzaehler.Value
			End Get
			Set(ByVal Value As Boolean)
				_Seitenzaehler = Value
			End Set
		End Property

		Public Property SpaltenAbstand() As Integer
			Get
				If Not _SpaltenAbstand.HasValue Then Return Nothing
				Return _SpaltenAbstand.Value
			End Get
			Set(ByVal Value As Integer)
				_SpaltenAbstand = Value
			End Set
		End Property

		Public Property SpaltenAnzahl() As Integer
			Get
				If Not _SpaltenAnzahl.HasValue Then Return Nothing
				Return _SpaltenAnzahl.Value
			End Get
			Set(ByVal Value As Integer)
				_SpaltenAnzahl = Value
			End Set
		End Property

		Public Property Ueberschrift() As String

		Public Property UntererRand() As Integer
			Get
				If Not _UntererRand.HasValue Then Return Nothing
				Return _UntererRand.Value
			End Get
			Set(ByVal Value As Integer)
				_UntererRand = Value
			End Set
		End Property

		Public Property ZeilenAbstand() As Integer
			Get
				If Not _ZeilenAbstand.HasValue Then Return Nothing
				Return _ZeilenAbstand.Value
			End Get
			Set(ByVal Value As Integer)
				_ZeilenAbstand = Value
			End Set
		End Property

		#End Region

		#Region "Protected Properties"

		#End Region

		#Region "Private Properties"

		''' <summary>
		''' Nothing means the option was missing or unparsable in the last Init. ValidateParams
		''' fails on any of these still Nothing, and the property getters turn Nothing into 0 or
		''' False.
		''' </summary>
		Private _BeschriftungsBreite As Integer?
		Private _Druckdatum As Boolean?
		Private _KopfzeilenHoehe As Integer?
		Private _KopfzeilenSpaltenAnzahl As Integer?
		Private _LinkerRand As Integer?
		Private _ObererRand As Integer?
		Private _Querformat As Boolean?
		Private _RechterRand As Integer?
		Private _Schriftgroesse As Integer?
		Private _Seitenzaehler As Boolean?
		Private _SpaltenAbstand As Integer?
		Private _SpaltenAnzahl As Integer?
		Private _UntererRand As Integer?
		Private _ZeilenAbstand As Integer?

		#End Region

		#End Region

		#Region "Public Methods"

		''' <summary>
		''' Empty because there is no default XML file; Print writes the XML data itself whenever
		''' XML is empty.
		''' </summary>
		Public Overrides Function GetDefaultXML() As String
			Return ""

		End Function

		#End Region

		#Region "Protected Methods"

		Protected Overrides Sub Init(ByVal pParamsDict As System.Collections.Generic.Dictionary(Of String, String))
			Dim strValue As String = ""
			Dim intValue As Integer = 0

			Try
				MyBase.Init(pParamsDict)

				' DataAccess is rebuilt on each call, so connection settings from an earlier Init
				' never carry over. Its DBType is set at the end to Server when a non-empty server
				' name was given, otherwise to FileSystem.
				DataAccess = New Global.Common.VB.Classes.DataAccess()
				DataAccess.FirmenNr = Me.FirmenNr

				' Server
				If pParamsDict.TryGetValue("SQLServer", strValue) Then
					DataAccess.Server = strValue
				End If

				' User
				If pParamsDict.TryGetValue("SQLUser", strValue) Then
					DataAccess.User = strValue
				End If

				' Passwort
				If pParamsDict.TryGetValue("SQLPasswort", strValue) Then
					DataAccess.Password = strValue
				End If

				' Datenbankpfad
				If pParamsDict.TryGetValue("DatabasePath", strValue) Then
					DataAccess.DatabasePath = strValue
				End If


				' Each option is cleared before parsing. A key that is absent or not an integer,
				' e.g. "12mm", therefore leaves the field Nothing instead of keeping the value
				' from an earlier Init, and ValidateParams then reports it as missing.
				_LinkerRand = Nothing
				If pParamsDict.TryGetValue("LinkerRand", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.LinkerRand = intValue
					End If
				End If

				_RechterRand = Nothing
				If pParamsDict.TryGetValue("RechterRand", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.RechterRand = intValue
					End If
				End If

				_ObererRand = Nothing
				If pParamsDict.TryGetValue("ObererRand", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.ObererRand = intValue
					End If
				End If

				_UntererRand = Nothing
				If pParamsDict.TryGetValue("UntererRand", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.UntererRand = intValue
					End If
				End If

				_SpaltenAnzahl = Nothing
				If pParamsDict.TryGetValue("SpaltenAnzahl", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.SpaltenAnzahl = intValue
					End If
				End If

				_SpaltenAbstand = Nothing
				If pParamsDict.TryGetValue("SpaltenAbstand", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.SpaltenAbstand = intValue
					End If
				End If

				_ZeilenAbstand = Nothing
				If pParamsDict.TryGetValue("ZeilenAbstand", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.ZeilenAbstand = intValue
					End If
				End If

				_BeschriftungsBreite = Nothing
				If pParamsDict.TryGetValue("BeschriftungsBreite", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.BeschriftungsBreite = intValue
					End If
				End If

				_Schriftgroesse = Nothing
				If pParamsDict.TryGetValue("Schriftgroesse", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.Schriftgroesse = intValue
					End If
				End If

				_KopfzeilenHoehe = Nothing
				If pParamsDict.TryGetValue("KopfzeilenHoehe", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.KopfzeilenHoehe = intValue
					End If
				End If

				_KopfzeilenSpaltenAnzahl = Nothing
				If pParamsDict.TryGetValue("KopfzeilenSpaltenAnzahl", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Me.KopfzeilenSpaltenAnzahl = intValue
					End If
				End If

				' Only the two BoolCollection spellings are accepted, compared case-insensitively;
				' any other text leaves the field Nothing, so ValidateParams reports it as
				' missing.
				_Querformat = Nothing
				If pParamsDict.TryGetValue("Querformat", strValue) Then
					If strValue.Equals(BoolCollection.BoolFalse, StringComparison.InvariantCultureIgnoreCase) Then
						Me.Querformat = False
					ElseIf strValue.Equals(BoolCollection.BoolTrue, StringComparison.InvariantCultureIgnoreCase) Then
						Me.Querformat = True
					End If
				End If

				_Seitenzaehler = Nothing
				If pParamsDict.TryGetValue("Seitenzaehler", strValue) Then
					If strValue.Equals(BoolCollection.BoolFalse, StringComparison.InvariantCultureIgnoreCase) Then
						Me.Seitenzaehler = False
					ElseIf strValue.Equals(BoolCollection.BoolTrue, StringComparison.InvariantCultureIgnoreCase) Then
						Me.Seitenzaehler = True
					End If
				End If

				_Druckdatum = Nothing
				If pParamsDict.TryGetValue("Druckdatum", strValue) Then
					If strValue.Equals(BoolCollection.BoolFalse, StringComparison.InvariantCultureIgnoreCase) Then
						Me.Druckdatum = False
					ElseIf strValue.Equals(BoolCollection.BoolTrue, StringComparison.InvariantCultureIgnoreCase) Then
						Me.Druckdatum = True
					End If
				End If

				' Text options accept any string, including an empty one; only an absent key
				' leaves them Nothing.
				_Nr = Nothing
				If pParamsDict.TryGetValue("Nr", strValue) Then
					Me.Nr = strValue
				End If

				_Ueberschrift = Nothing
				If pParamsDict.TryGetValue("Ueberschrift", strValue) Then
					Me.Ueberschrift = strValue
				End If


				' Je nach Parameter übergebener Daten Art der Datenbank festlegen
				DataAccess.DBType = If(Not String.IsNullOrEmpty(DataAccess.Server), Global.Common.VB.Classes.DataAccess.EnumDBType.Server, Global.Common.VB.Classes.DataAccess.EnumDBType.FileSystem)

			Catch objException As Exception
				' Errors are shown and swallowed, so Init returns normally with whatever fields
				' were set before the failure, and ValidateParams reports those still Nothing.
				Global.Common.VB.Dialogs.CdMsgBox.ShowErr(objException)
			End Try

		End Sub


		Protected Overrides Function Print() As EnumActionResult
			' Starts as Error, so any exception before MyBase.Print completes returns Error.
			Dim enuResult As EnumActionResult = EnumActionResult.Error
			' These stay empty unless this call creates the temporary file, which tells the
			' Finally block what to reset and delete.
			Dim strTempPdfFilePath As String = ""
			Dim strTempXMLFilePath As String = ""

			Try
				Dim strTempPath As String = IO.Path.Combine(Global.Common.VB.Classes.PathHelper.GetTempPath(), "ReportVelveLor_InfoDB")
				System.IO.Directory.CreateDirectory(strTempPath)
				Dim strErrMsg = ""
				' Removes files older than one day (TimeSpan 1,0,0,0) from the temp folder. A
				' failure here is reported, but printing continues.
				Global.Common.VB.Classes.FileHelper.DeleteObsoleteFilesInDir(strTempPath, New TimeSpan(1, 0, 0, 0), "*.*", strErrMsg)
				If Not String.IsNullOrEmpty(strErrMsg) Then
					Dim strMsg = "Fehler beim Löschen temporärer Dateien in Modul ReportVelveLor_InfoDBBaseClass.Print"
					Global.Common.VB.Dialogs.CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
				End If

				' Pdf-Form erstellen
				If String.IsNullOrEmpty(ReportFile) Then
					' A caller-supplied ReportFile is used as is. Otherwise the form is generated
					' in the temp folder from the layout options, with the same "_" field prefix
					' that is passed to WriteXMLFile_InfoDB.
					strTempPdfFilePath = Global.Common.VB.Classes.PathHelper.CreateUniqueFilePath(IO.Path.Combine(strTempPath, "ReportVelveLor_InfoDB.pdf"))
					InfoDBPdfFormCreator.Instance.CreatePdfForm(strTempPdfFilePath, Me.DataAccess, Bereich, Nr, Me.LinkerRand, Me.RechterRand, Me.ObererRand, Me.UntererRand, Me.SpaltenAnzahl, Me.SpaltenAbstand, Me.ZeilenAbstand, Me.BeschriftungsBreite,
							Me.Querformat, Me.Schriftgroesse, "_", Me.KopfzeilenHoehe, Me.KopfzeilenSpaltenAnzahl, Ueberschrift, Seitenzaehler, Druckdatum)
					Me.ReportFile = strTempPdfFilePath
				End If

				' XML-Datei erstellen
				If String.IsNullOrEmpty(XML) Then
					' Same pattern for the data: a caller-supplied XML is kept, otherwise the
					' field values for Bereich and Nr are written to a temporary file.
					strTempXMLFilePath = Global.Common.VB.Classes.PathHelper.CreateUniqueFilePath(IO.Path.Combine(strTempPath, "ReportVelveLor_InfoDB.xml"))
					WriteXMLFile_InfoDB(strTempXMLFilePath, Me.DataAccess, Bereich, Nr, "_")
					Me.XML = strTempXMLFilePath
				End If


				enuResult = MyBase.Print()

			Catch objException As Exception
				Global.Common.VB.Dialogs.CdMsgBox.ShowErr(objException)
			Finally
				' Only properties set by this call are cleared, so caller-supplied paths stay as
				' they were, and a later Print generates fresh files.
				If Not String.IsNullOrEmpty(strTempPdfFilePath) Then
					Me.ReportFile = ""
				End If
				' File.Exists returns False for an empty path, so nothing is deleted when no
				' temporary file was created.
				If IO.File.Exists(strTempPdfFilePath) Then
					IO.File.Delete(strTempPdfFilePath)
				End If

				If Not String.IsNullOrEmpty(strTempXMLFilePath) Then
					Me.XML = ""
				End If
				If IO.File.Exists(strTempXMLFilePath) Then
					IO.File.Delete(strTempXMLFilePath)
				End If

			End Try

			Return enuResult

		End Function

		''' <summary>
		''' Returns an empty string when printing may proceed, otherwise the message for the first
		''' problem found.
		''' </summary>
		Public Overrides Function ValidateParams() As String
			Dim strReturn As String = ""

			Try
				strReturn = MyBase.ValidateParams()

				' A base error is returned unchanged, and the two formula-management modes skip
				' the option checks entirely.
				If Not String.IsNullOrEmpty(strReturn) _
				Or (Modus = ModusCollection.ModusGetFormulaEntries) _
				Or (Modus = ModusCollection.ModusUpdateFormula) Then
					Return strReturn
				End If

				' The checks run in a fixed order and stop at the first missing option, so if both
				' LinkerRand and Schriftgroesse are missing, only LinkerRand is reported. Fields
				' are tested rather than properties because the properties return 0 or False when
				' unset.
				If Not _LinkerRand.HasValue Then
					strReturn = "Parameter 'LinkerRand' fehlt."
					Return strReturn
				End If
				If Not _RechterRand.HasValue Then
					strReturn = "Parameter 'RechterRand' fehlt."
					Return strReturn
				End If
				If Not _ObererRand.HasValue Then
					strReturn = "Parameter 'ObererRand' fehlt."
					Return strReturn
				End If
				If Not _UntererRand.HasValue Then
					strReturn = "Parameter 'UntererRand' fehlt."
					Return strReturn
				End If
				If Not _SpaltenAnzahl.HasValue Then
					strReturn = "Parameter 'SpaltenAnzahl' fehlt."
					Return strReturn
				End If
				If Not _SpaltenAbstand.HasValue Then
					strReturn = "Parameter 'SpaltenAbstand' fehlt."
					Return strReturn
				End If
				If Not _ZeilenAbstand.HasValue Then
					strReturn = "Parameter 'ZeilenAbstand' fehlt."
					Return strReturn
				End If
				If Not _BeschriftungsBreite.HasValue Then
					strReturn = "Parameter 'BeschriftungsBreite' fehlt."
					Return strReturn
				End If
				If Not _Querformat.HasValue Then
					strReturn = "Parameter 'Querformat' fehlt."
					Return strReturn
				End If
				If Not _Seitenzaehler.HasValue Then
					strReturn = "Parameter 'Seitenzaehler' fehlt."
					Return strReturn
				End If
				If Not _Druckdatum.HasValue Then
					strReturn = "Parameter 'Druckdatum' fehlt."
					Return strReturn
				End If
				If Not _Schriftgroesse.HasValue Then
					strReturn = "Parameter 'Schriftgroesse' fehlt."
					Return strReturn
				End If
				If Not _KopfzeilenHoehe.HasValue Then
					strReturn = "Parameter 'KopfzeilenHoehe' fehlt."
					Return strReturn
				End If
				If Not _KopfzeilenSpaltenAnzahl.HasValue Then
					strReturn = "Parameter 'KopfzeilenSpaltenAnzahl' fehlt."
					Return strReturn
				End If
				' Nothing only when the key was absent; an empty Nr passes.
				If IsNothing(_Nr) Then
					strReturn = "Parameter 'Nr' fehlt."
					Return strReturn
				End If
				If IsNothing(_Ueberschrift) Then
					strReturn = "Parameter 'Ueberschrift' fehlt."
					Return strReturn
				End If


			Catch objException As Exception
				Global.Common.VB.Dialogs.CdMsgBox.ShowErr(objException)
			End Try

			Return strReturn
		End Function

		#End Region

		#Region "Private Methods"

		Private Sub WriteXMLFile_InfoDB(ByVal pstrXMLFile As String, ByVal pDA As Global.Common.VB.Classes.DataAccess, ByVal penuBereich As Global.Common.VB.Data.Entities.EnumInfoDBBereich, ByVal pstrNr As String, ByVal pstrDruckfeldPrefix As String)
			' Builds the form field list for the given area and number, serializes it with
			' PdfFileContent.WriteXmlText, and writes the result to the target file.
			Dim lFormFields As List(Of PdfLib.FormFieldContent) = DefinePDFFormFields.DefinePDFFormFieldsInfoDB(pDA, penuBereich, pstrNr, pstrDruckfeldPrefix)
			Dim objPdfFileContent As New PdfLib.PdfFileContent With {
				.FormFields = lFormFields
			}
			Dim strXmlContent As String = objPdfFileContent.WriteXmlText()
			' Clears any read-only flag first, because WriteAllText throws on a read-only file
			' instead of overwriting it.
			Global.Common.VB.Classes.FileHelper.SetFileAttributeReadOnly(pstrXMLFile, False)
			IO.File.WriteAllText(pstrXMLFile, strXmlContent)
		End Sub

		#End Region

	End Class
End Namespace
