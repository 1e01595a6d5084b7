' Produces a monthly working-time documentation report for selected employees. Init reads year,
' month, employee numbers and connection settings from a parameter dictionary into properties and
' a DataAccess object. Unless an XML file was already supplied, Print queries the time entries,
' writes them to a temporary XML file, points XML at it and lets the base class print it, then
' removes the file again. GetFields adds the relation that links each employee record to its day
' records, and HourString formats minute totals as hours and minutes for the XML.
Imports System.Windows
Imports Common.VB.Classes.Reporting
Imports Common.VB.Collections
Imports Common.VB.Dialogs


Namespace Classes.Reports.WinPlaner.DokumentationArbeitszeit

	Public Class ReportWinPlaner_DokumentationArbeitszeit
		Inherits LLReportBaseClass

#Region "Properties"

		''' <summary>
		''' Connection settings built in Init; FirmenNrRequired and XMLRequired both read it, so
		''' Init must have run before either is queried.
		''' </summary>
		Public Property DataAccess As Global.Common.VB.Classes.DataAccess

		Public Overrides ReadOnly Property FirmenNrRequired As Boolean
			Get

				' A firm number is needed whenever the base requires it or a database source
				' (server or file path) is configured, because WriteXMLFile loads the firm name
				' through DataAccess.FirmenNr.
				If MyBase.FirmenNrRequired Then
					Return True
				Else
					Return Not String.IsNullOrEmpty(DataAccess.Server) Or Not String.IsNullOrEmpty(DataAccess.DatabasePath)
				End If
			End Get
		End Property

		Public Overrides ReadOnly Property FormulaSection As String
			Get
				' Fixed prefix followed by the module identifier; the default report entry below
				' passes the same section.
				Return "WinPlaner DokumentationArbeitszeit WinReport" & ReportBaseClass.ModulCollection.ModulWinPlaner_DokumentationArbeitszeit
			End Get
		End Property

		Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
		Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
			Get

				' Built on first access and cached, so every later call returns the same list with
				' its single Standard entry.
				If IsNothing(_FormulaDefaultEntries) Then

					_FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
					_FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\DokumentationArbeitszeit.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_DokumentationArbeitszeit, FormulaSection))
				End If
				Return _FormulaDefaultEntries
			End Get
		End Property


		''' <summary>
		''' Set by Init; stays 0 when the parameter is absent or not an integer, and likewise for
		''' Monat.
		''' </summary>
		Public Property Jahr As Integer
		Public Property Monat As Integer
		''' <summary>
		''' Employee numbers from the semicolon-separated MitarbNummern parameter; an empty array
		''' when the parameter is absent.
		''' </summary>
		Public Property MitarbNummern As String()


		Public Overrides ReadOnly Property XMLRequired As Boolean
			Get

				' XML input is only demanded when the base asks for it and no database source is
				' configured; with a server or file path, Print generates the data itself.
				If Not MyBase.XMLRequired Then
					Return False
				Else
					Return String.IsNullOrEmpty(DataAccess.Server) And String.IsNullOrEmpty(DataAccess.DatabasePath)
				End If
			End Get
		End Property

#End Region

#Region "Methods"

		Public Overrides Function GetDefaultXML() As String
			Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\DokumentationArbeitszeit.xml")
		End Function

		''' <summary>
		''' Takes the base DataSet and links Mitarbeiter.Nummer to Tag.Nummer, matching the Nummer
		''' child that WriteXMLFile puts into every Tag element. On any error the message is shown
		''' and an empty DataSet is returned instead.
		''' </summary>
		Public Overrides Function GetFields() As Object

			Dim objReturn As Object = New DataSet

			Try

				' DataSet bilden
				Dim myDataSet As DataSet = CType(MyBase.GetFields, DataSet)

				' DataViewRelations bilden
				Dim myDataRelation As New DataRelation("Mitarbeiter_Tag", myDataSet.Tables("Mitarbeiter").Columns("Nummer"), myDataSet.Tables("Tag").Columns("Nummer"))
				myDataSet.Relations.Add(myDataRelation)

				objReturn = myDataSet
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
			Return objReturn
		End Function

		''' <summary>
		''' Formats a signed minute count as h:mm. Integer division truncates toward zero, so -75
		''' gives hours 1 and minutes 15, i.e. "-1:15"; -30 gives "0:30" and then "-0:30"; 525 gives
		''' "8:45".
		''' </summary>
		Private Function HourString(pintMinutes As Integer) As String

			Dim strREturn As String = ""

			Try

				Dim hours As Integer = Math.Abs(pintMinutes \ 60)
				Dim minutes As Integer = Math.Abs(pintMinutes - (60 * (pintMinutes \ 60)))

				Dim strMinutes As String = $"{hours}:{minutes:00}"

				' The sign has to be added separately because both parts were made absolute above.
				If pintMinutes < 0 Then
					strMinutes = "-" & strMinutes
				End If

				strREturn = strMinutes
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
			Return strREturn
		End Function

		''' <summary>
		''' Every value is reset to its default before reading, so a missing parameter never leaves
		''' a value from an earlier run in place.
		''' </summary>
		Protected Overrides Sub Init(ByVal pParamsDict As Dictionary(Of String, String))

			Dim strValue As String = ""
			Dim intValue As Integer = 0

			Try
				MyBase.Init(pParamsDict)

				Jahr = 0
				If pParamsDict.TryGetValue("Jahr", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Jahr = intValue
					End If
				End If
				Monat = 0
				If pParamsDict.TryGetValue("Monat", strValue) Then
					If Integer.TryParse(strValue, intValue) Then
						Monat = intValue
					End If
				End If
				' For example "10;12" yields {"10","12"}; an empty parameter value yields one
				' empty element.
				MitarbNummern = New String() {}
				If pParamsDict.TryGetValue("MitarbNummern", strValue) Then
					MitarbNummern = strValue.Split(";"c)
				End If

				' A new DataAccess on each Init; it takes the FirmenNr that is current after the
				' base initialisation.
				DataAccess = New Global.Common.VB.Classes.DataAccess
				DataAccess.FirmenNr = FirmenNr
				If pParamsDict.TryGetValue("SQLServer", strValue) Then
					DataAccess.Server = strValue
				End If
				If pParamsDict.TryGetValue("SQLUser", strValue) Then
					DataAccess.User = strValue
				End If
				If pParamsDict.TryGetValue("SQLPasswort", strValue) Then
					DataAccess.Password = strValue
				End If
				If pParamsDict.TryGetValue("DatabasePath", strValue) Then
					DataAccess.DatabasePath = strValue
				End If

				' Without a server the DatabasePath is used as an Access database; any server name
				' selects SQL Server.
				DataAccess.DBType = If(String.IsNullOrEmpty(DataAccess.Server), Global.Common.VB.Classes.DataAccess.EnumDBType.Access, Global.Common.VB.Classes.DataAccess.EnumDBType.SQLServer)

			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

		''' <summary>
		''' When XML is already set, that file is printed as is; otherwise the data is first
		''' generated into a temporary file.
		''' </summary>
		Protected Overrides Function Print() As EnumActionResult

			Dim actionResult As EnumActionResult = EnumActionResult.Error

			Dim strXMLFile As String = ""

			Try

				Dim strTempPath As String = IO.Path.Combine(Global.Common.VB.Classes.PathHelper.GetTempPath(), "ReportWinPlaner_DokumentationArbeitszeit")

				' CreateDirectory does nothing if the folder already exists.
				IO.Directory.CreateDirectory(strTempPath)

				Dim strErrMsg As String = ""
				' Files older than one day are purged; a failure is only reported and printing
				' goes on.
				Global.Common.VB.Classes.FileHelper.DeleteObsoleteFilesInDir(strTempPath, New TimeSpan(1, 0, 0, 0), "*.*", strErrMsg)
				If Not String.IsNullOrEmpty(strErrMsg) Then
					Dim strMsg = "Fehler beim Löschen temporärer Dateien in Modul ReportWinPlaner_DokumentationArbeitszeit.Print"
					CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
				End If

				If String.IsNullOrEmpty(XML) Then

					strXMLFile = Global.Common.VB.Classes.PathHelper.CreateUniqueFilePath(IO.Path.Combine(strTempPath, "ReportWinPlaner_DokumentationArbeitszeit.xml"))

					Dim blnDataFound As Boolean = False
					WriteXMLFile_DokumentationArbeitzszeit(strXMLFile, DataAccess, Jahr, Monat, MitarbNummern, blnDataFound)

					' No entries, or a failure while writing, ends here with the Error result; the
					' Finally block still removes the file.
					If Not blnDataFound Then
						MessageBox.Show("Es liegen keine Zeitwerte für den ausgewählten Zeitraum vor.", "ermittle Daten für die Dokumentation der Arbeitszeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
						Return actionResult
					End If

					XML = strXMLFile

				End If

				actionResult = MyBase.Print
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			Finally

				' XML is cleared only when this call generated the file, so an XML path supplied
				' by the caller stays in place.
				If Not String.IsNullOrEmpty(strXMLFile) Then
					XML = ""
				End If

				' The temporary file is deleted on every path, including errors and the no-data
				' return.
				If IO.File.Exists(strXMLFile) Then
					IO.File.Delete(strXMLFile)
				End If
			End Try
			Return actionResult
		End Function

		''' <summary>
		''' Writes the report XML: a Variablen block with firm name, month and year, then for each
		''' employee a Mitarbeiter element with the total, followed by one Tag element per time
		''' entry, all directly under Report. prefbolDataFound ends false when the query is empty,
		''' the firm cannot be loaded, or an exception occurs.
		''' </summary>
		Private Sub WriteXMLFile_DokumentationArbeitzszeit(pstrXMLFile As String, pDA As Global.Common.VB.Classes.DataAccess, pintJahr As Integer, pintMonat As Integer, parrSelMitarbNummern As String(),
																											 ByRef prefbolDataFound As Boolean)

			prefbolDataFound = False

			Try

				Dim datVon As Date = DateSerial(pintJahr, pintMonat, 1)
				Dim datBis As Date = datVon.AddMonths(1) - New TimeSpan(0, 0, 1)

				Dim lstEntries As List(Of DataObjectDokumentationArbeitszeit) = DataObjectDokumentationArbeitszeit.GetDataReportDokumentationArbeitszeit(pDA, pintJahr, pintMonat, parrSelMitarbNummern)

				prefbolDataFound = lstEntries.Count > 0

				If Not prefbolDataFound Then Return

				' Sorting by name, then number, day and times puts each employee's entries next to
				' each other in chronological order, which the group-change check in the loop
				' relies on.
				lstEntries = lstEntries.OrderBy(Function(daz) daz.Name).ThenBy(Function(daz) daz.Nummer).ThenBy(Function(daz) daz.Tag).ThenBy(Function(daz) daz.ZeitKommt).ThenBy(Function(daz) daz.ZeitGeht).ToList

				' Datei ggf. löschen
				If IO.File.Exists(pstrXMLFile) Then
					IO.File.Delete(pstrXMLFile)
				End If

				' XML-Workspace aufbauen
				Dim workspace = New System.Xml.XmlWriterSettings
				workspace.Indent = True
				workspace.IndentChars = "   "     ' Einrückung begründen
				workspace.Encoding = System.Text.Encoding.UTF8     ' Zeichensatz festlegen

				' neues Dokument anlegen
				Using writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(pstrXMLFile, workspace)

					' Kopfdaten in XML-Datei
					writer.WriteStartDocument()
					writer.WriteComment("Datenaufbereitung Dokumentation Arbeitszeiten (Monat) aus WinReport (" & DateTime.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

					' Beginn Report
					writer.WriteStartElement("Report")

					' Beginn Variablen
					writer.WriteStartElement("Variablen")

					Dim rh = New Global.Common.VB.Data.Repositories.VelvelorFirmaRepository(pDA)
					Dim strErrMsg As String = ""
					Dim firma As Global.Common.VB.Data.Entities.VelvelorFirma = rh.GetByRecordNr(pDA.FirmenNr, strErrMsg)
					' If the firm cannot be loaded, the method returns with no data found, so
					' Print shows its no-data message after this error; leaving the Using block
					' disposes the writer.
					If Not String.IsNullOrEmpty(strErrMsg) Then
						Dim strMsg = "Fehler beim Laden der Firmen-Daten"
						CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
						prefbolDataFound = False
						Return
					End If

					writer.WriteStartElement("Firma")
					writer.WriteString(firma.Firmenname)
					writer.WriteEndElement()
					writer.WriteStartElement("Monat")
					writer.WriteString(pintMonat.ToString)
					writer.WriteEndElement()
					writer.WriteStartElement("Jahr")
					writer.WriteString(pintJahr.ToString)
					writer.WriteEndElement()

					writer.WriteEndElement()
					' Ende Variablen

					' Mitarbeiter
					Dim strNZ As String = String.Empty

					For Each daz In lstEntries

						' strNZ holds the number of the current group; a change starts a new
						' employee block.
						If daz.Nummer <> strNZ Then

							strNZ = daz.Nummer

							' Mitarbeiter-Stunden ermitteln
							Dim arrMitarbEntries As List(Of DataObjectDokumentationArbeitszeit) = lstEntries.FindAll(Function(fc) fc.Nummer = strNZ)
							Dim intTorageMitarb As Integer = 0
							For Each fc In arrMitarbEntries
								If fc.Stunden <> 0 Then
									intTorageMitarb += CInt(Math.Round(fc.Stunden * 60, MidpointRounding.AwayFromZero))
								End If
							Next

							writer.WriteStartElement("Mitarbeiter")
							writer.WriteStartElement("Nummer")
							writer.WriteString(daz.Nummer)
							writer.WriteEndElement()
							writer.WriteStartElement("Name1")
							writer.WriteString(daz.Name)
							writer.WriteEndElement()
							writer.WriteStartElement("Summe")
							writer.WriteString(HourString(intTorageMitarb))
							writer.WriteEndElement()
							' The Mitarbeiter element is closed before the Tag elements, which are
							' its siblings and link back to it only through Nummer.
							writer.WriteEndElement()

						End If

						writer.WriteStartElement("Tag")
						writer.WriteStartElement("Nummer")
						writer.WriteString(daz.Nummer)
						writer.WriteEndElement()
						writer.WriteStartElement("TagNr")
						writer.WriteString(daz.Tag.ToString)
						writer.WriteEndElement()
						writer.WriteStartElement("Beginn")
						writer.WriteString(daz.ZeitKommt)
						writer.WriteEndElement()
						writer.WriteStartElement("Ende")
						writer.WriteString(daz.ZeitGeht)
						writer.WriteEndElement()
						writer.WriteStartElement("ZeitArt")
						writer.WriteString(daz.ZeitArt)
						writer.WriteEndElement()

						writer.WriteStartElement("Dauer")
						' Same rounding as the total; a zero duration leaves Dauer as an empty
						' element.
						Dim intMinutes As Integer = CInt(Math.Round(daz.Stunden * 60, MidpointRounding.AwayFromZero))
						If intMinutes <> 0 Then
							writer.WriteString(HourString(intMinutes))
						End If
						writer.WriteEndElement()
						writer.WriteStartElement("LohnArt")
						writer.WriteString(daz.LohnArt)
						writer.WriteEndElement()
						writer.WriteStartElement("StdPrj")
						writer.WriteString(daz.StdPrj)
						writer.WriteEndElement()
						writer.WriteStartElement("Bemerkung")
						' All remarks of the entry are joined into one comma-separated string.
						writer.WriteString(String.Join(", ", daz.Bemerkungen))
						writer.WriteEndElement()

						writer.WriteEndElement()
						' Ende Tag
					Next

					' Ende Report
					writer.WriteEndElement()

					' puffer entleeren
					writer.Flush()

					' close the file
					writer.Close()

				End Using

			Catch ex As Exception
				' A partly written file is left for Print to delete, and the entry counts as not
				' found.
				prefbolDataFound = False
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try

		End Sub

#End Region

	End Class

End Namespace
