' Prepares the monthly customs working-time list ("Zollliste") for a reporting base class,
' optionally writing its data to a temporary XML file first. Init reads year, month, employee
' numbers and connection settings from the parameter dictionary and builds the DataAccess object.
' FirmenNrRequired and XMLRequired both read that object, so Init has to run before they are
' queried. When no XML has been assigned, Print calls WriteXMLFile_ZollListe to produce one, hands
' it to the base print, and finally clears XML and deletes the file. GetFields then links the
' Mitarbeiter summary rows to their Tag rows through a DataRelation on Nummer.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Windows
Imports System.Xml
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs

Namespace Classes.Reports.WinPlaner.ZollListe

  ''' <summary>
  ''' Offers two layouts, Standard and Industriezeit, over the same XML: clock-style values and
  ''' minutes for one, decimal-hour values for the other.
  ''' </summary>
  Public Class ReportWinPlaner_ZollListe
    Inherits LLReportBaseClass

#Region "Property DataAccess"
    ''' <summary>
    ''' Stays Nothing until Init assigns a new instance, and every call to Init replaces it.
    ''' </summary>
    Private _DataAccess As DataAccess
    Public Property DataAccess As DataAccess
      Get
        Return _DataAccess
      End Get
      Set(value As DataAccess)
        _DataAccess = value
      End Set
    End Property
#End Region 'Property DataAccess

#Region "Property FirmenNrRequired"
    Public Overrides ReadOnly Property FirmenNrRequired As Boolean
      Get
        If (MyBase.FirmenNrRequired) Then
          Return True
        Else
          ' A company number is needed as soon as either a server or a database path was supplied,
          ' even when the base class alone would not require one; Or evaluates both operands.
          Return (Not String.IsNullOrEmpty(DataAccess.Server) Or
                  Not String.IsNullOrEmpty(DataAccess.DatabasePath))
        End If
      End Get
    End Property
#End Region 'Property FirmenNrRequired

#Region "Property FormulaSection"
    ''' <summary>
    ''' The module identifier is appended so this section stays distinct from those of other
    ''' modules.
    ''' </summary>
    Public Overrides ReadOnly Property FormulaSection As String
      Get
        Return "WinPlaner ZollListe WinReport" &
               ReportBaseClass.ModulCollection.ModulWinPlaner_ZollListe
      End Get
    End Property
#End Region 'Property FormulaSection

#Region "Property FormulaDefaultEntries"
    Private _FormulaDefaultEntries As List(Of ReportFile)
    ''' <summary>
    ''' Built on first access and cached, so later reads return the same list instance.
    ''' </summary>
    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
      Get
        If (IsNothing(_FormulaDefaultEntries)) Then
          _FormulaDefaultEntries = New List(Of ReportFile)

          ' Entry 1 is the default layout; both entries share the module and formula section and
          ' differ only in id, caption and layout file.
          _FormulaDefaultEntries.Add(New ReportFile(1,
                    "Standard",
                    Path.Combine(DefaultReportFilePath,
                                 "WinPlaner\ZollListe.lst"),
                                 True,
                                 ReportBaseClass.ModulCollection.ModulWinPlaner_ZollListe,
                                 FormulaSection))

          _FormulaDefaultEntries.Add(New ReportFile(2,
                    "Industriezeit",
                    Path.Combine(DefaultReportFilePath,
                                 "WinPlaner\ZollListeIndustriezeit.lst"),
                                 True,
                                 ReportBaseClass.ModulCollection.ModulWinPlaner_ZollListe,
                                 FormulaSection))
        End If

        Return _FormulaDefaultEntries
      End Get
    End Property
#End Region 'Property FormulaDefaultEntries

#Region "Property Jahr"
    Private _Jahr As Integer
    Public Property Jahr As Integer
      Get
        Return _Jahr
      End Get
      Set(value As Integer)
        _Jahr = value
      End Set
    End Property
#End Region 'Property Jahr

#Region "Property Monat"
    Private _Monat As Integer
    Public Property Monat As Integer
      Get
        Return _Monat
      End Get
      Set(value As Integer)
        _Monat = value
      End Set
    End Property
#End Region 'Property Monat

#Region "Property MitarbNummern"
    ''' <summary>
    ''' Holds the employee numbers from the ";"-separated parameter; Init resets it to an empty
    ''' array when the parameter is absent.
    ''' </summary>
    Private _MitarbNummern As String()
    Public Property MitarbNummern As String()
      Get
        Return _MitarbNummern
      End Get
      Set(value As String())
        _MitarbNummern = value
      End Set
    End Property
#End Region 'Property MitarbNummern

#Region "Property XMLRequired"
    Public Overrides ReadOnly Property XMLRequired As Boolean
      Get
        If (Not MyBase.XMLRequired) Then
          Return False
        Else
          ' An external XML is demanded only when the base class wants one and no connection
          ' information exists to build the data here; with a server or a path, Print generates
          ' the file itself.
          Return (String.IsNullOrEmpty(DataAccess.Server) And
                  String.IsNullOrEmpty(DataAccess.DatabasePath))
        End If
      End Get
    End Property
#End Region 'Property XMLRequired

#Region "Constructor (1)"
    Public Sub New()
      ' das default-XML-File wird nur benötigt, sollte es kein Formel-eintrag geben, und die Erstellung des Reports soll gleich starten (AppParam "EntryId", siehe ReportBaseClass.InitSimpleParams)
      ' siehe auch code in LlReportBaseClass.FillCmbQuery
      ' hierzu (Zuweisung eines default-XML-Pfades) musste MyParams als Dictionary erzeugt und public gemacht werden
    End Sub
#End Region 'Constructor (1)

#Region "GetDefaultXML"
    ''' <summary>
    ''' Fallback data file, used when no formula entry exists and the report should start right
    ''' away, as the constructor note says.
    ''' </summary>
    Public Overrides Function GetDefaultXML() As String
      Return Path.Combine(DefaultXMLFilePath,
                          "WinPlaner\ZollListe.xml")
    End Function
#End Region 'GetDefaultXML

#Region "GetFields"
    ''' <summary>
    ''' On any failure the error is shown and an empty DataSet is returned in place of the base
    ''' data.
    ''' </summary>
    Public Overrides Function GetFields() As Object
      ' erzeugen und übergeben von ReportFields (als leeres DataSet)
      Dim functionReturnValue As Object = New DataSet

      Try
        ' The base class loads the tables Mitarbeiter and Tag, which mirror the elements written
        ' by WriteXMLFile_ZollListe.
        Dim dsReport As DataSet = CType(MyBase.GetFields(), DataSet)

        ' die Beziehung Mitarbeiter-Tag muss aufgebaut werden
        Dim relation As New DataRelation("Mitarbeiter_Tag",
                                         dsReport.Tables("Mitarbeiter").Columns("Nummer"),
                                         dsReport.Tables("Tag").Columns("Nummer"))
        ' With default constraints, Nummer must be unique in Mitarbeiter and each Tag row needs a
        ' matching parent; the writer satisfies this by emitting exactly one Mitarbeiter element
        ' per number.
        dsReport.Relations.Add(relation)

        functionReturnValue = dsReport

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

      Return functionReturnValue

    End Function
#End Region 'GetFields

#Region "Init"
    ''' <summary>
    ''' Each report parameter is reset to its default before parsing, so values from an earlier call
    ''' never carry over.
    ''' </summary>
    Protected Overrides Sub Init(pParamsDict As Dictionary(Of String, String))

      ' der Entwickler bekommt hier im Code die Möglichkeit auf die Eigenschaften zuzugreifen, die er später in der Report-Vorlage braucht

      Dim strValue As String = ""
      Dim intValue As Integer = 0

      Try
        ' The base handles the common parameters first; FirmenNr, copied further down, is read
        ' after this call.
        MyBase.Init(pParamsDict)

        ' spez. Parameter für Zollliste

        Jahr = 0
        ' A missing key or a non-numeric value leaves the year at 0; the month below behaves the
        ' same way.
        If (pParamsDict.TryGetValue("Jahr", strValue) AndAlso
            Integer.TryParse(strValue, intValue)) Then
          Jahr = intValue
        End If

        Monat = 0
        If (pParamsDict.TryGetValue("Monat", strValue) AndAlso
            Integer.TryParse(strValue, intValue)) Then
          Monat = intValue
        End If

        MitarbNummern = New String() {}
        If (pParamsDict.TryGetValue("MitarbNummern", strValue)) Then
          ' Splits on ";" without removing entries, e.g. "12;15" gives {"12","15"}, while an empty
          ' value gives one empty string.
          MitarbNummern = strValue.Split(";"c)
        End If

        ' DataAccess

        DataAccess = New DataAccess

        ' The company number comes from the base class and is later used to load the company name
        ' for the XML header.
        DataAccess.FirmenNr = FirmenNr

        If (pParamsDict.TryGetValue("SQLServer", strValue)) Then
          DataAccess.Server = strValue
        End If

        If (pParamsDict.TryGetValue("SQLUser", strValue)) Then
          DataAccess.User = strValue
        End If

        If (pParamsDict.TryGetValue("SQLPasswort", strValue)) Then
          DataAccess.Password = strValue
        End If

        If (pParamsDict.TryGetValue("DatabasePath", strValue)) Then
          DataAccess.DatabasePath = strValue
        End If

        ' The provider depends only on Server: empty means Access, anything else SQL Server;
        ' DatabasePath does not influence this choice.
        DataAccess.DBType = If(String.IsNullOrEmpty(DataAccess.Server),
                               DataAccess.EnumDBType.Access,
                               DataAccess.EnumDBType.SQLServer)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

    End Sub
#End Region 'Init

#Region "HourString"
    ''' <summary>
    ''' Einen Zeitwert in Minuten wird in einen String vom Typ "HH:mm" formatiert
    ''' </summary>
    ''' <param name="pintMinutes"></param>
    ''' <returns></returns>
    ''' <remarks>führendes "-" wird beibehalten</remarks>
    Private Function HourString(pintMinutes As Integer) As String

      Dim strRet As String = ""

      Try

        ' Integer division truncates toward zero, so both parts come out as absolute values, e.g.
        ' -75 gives 75\60 = 1 hour and |-75 - (-60)| = 15 minutes. Hours are not padded, e.g. 125
        ' gives "2:05".
        Dim intHour As Integer = Math.Abs(pintMinutes \ 60)
        Dim intMinute As Integer = Math.Abs(pintMinutes - (60 * (pintMinutes \ 60)))

        Dim strHourPart As String = String.Format("{0}:{1:00}", intHour, intMinute)

        ' The sign is added separately because the hour part alone would lose it, e.g. -30 gives
        ' hour 0 and minute 30, which becomes "-0:30".
        If (pintMinutes < 0) Then
          strHourPart = "-" & strHourPart
        End If

        strRet = strHourPart

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

      Return strRet

    End Function
#End Region 'HourString

#Region "Print"
    ''' <summary>
    ''' Starts from Error, so every early return without a base print reports failure to the caller.
    ''' </summary>
    Protected Overrides Function Print() As EnumActionResult

      Dim fncReturn As EnumActionResult = EnumActionResult.Error
      Dim strXMLFile As String = ""

      Try

        ' temp. Verzeichnis anlegen

        Dim strTempPath As String = Path.Combine(PathHelper.GetTempPath,
                                                 "ReportWinPlaner_ZollListe")
        ' All generated files live in one fixed subfolder of the temp path; CreateDirectory does
        ' nothing if it already exists.
        Directory.CreateDirectory(strTempPath)

        Dim strErrMsg As String = ""
        ' Clears out files older than one day from earlier runs; a cleanup problem is only
        ' reported and printing continues.
        FileHelper.DeleteObsoleteFilesInDir(strTempPath,
                                            New TimeSpan(1, 0, 0, 0),
                                            "*.*",
                                            strErrMsg)
        If (Not String.IsNullOrEmpty(strErrMsg)) Then
          Dim strMsg As String = "Fehler beim Löschen temporärer Dateien in Modul ReportWinPlaner_ZollListe.Print"
          CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
        End If

        ' XML erzeugen (in diesem Fall nur, wenn lokaler Zugriff und Access-Datenbank)

        If (String.IsNullOrEmpty(XML)) Then  ' die XML soll generiert werden

          ' The generated file goes into the temp folder; remembering its path here is what lets
          ' Finally tell a generated XML from one supplied by the caller.
          strXMLFile = PathHelper.CreateUniqueFilePath(Path.Combine(strTempPath,
                                                                    "ReportWinPlaner_ZollListe.xml"))

          Dim blnDataFound As Boolean = False

          ' The DataAccess built in Init must exist here; blnDataFound comes back False both when
          ' there is no data and when writing failed.
          WriteXMLFile_ZollListe(strXMLFile,
                                 DataAccess,
                                 Jahr,
                                 Monat,
                                 MitarbNummern,
                                 blnDataFound)

          ' Fehler oder SollZeiten nicht vorhanden?
          If (Not blnDataFound) Then
            MessageBox.Show("Es liegen keine Zeitwerte für den ausgewählten Zeitraum vor.",
                            "ermittle Daten für die Dokumentation der Arbeitszeiten...",
                            MessageBoxButton.OK,
                            MessageBoxImage.Information)
            ' No print occurs here, and Finally still deletes whatever partial file was written.
            Return fncReturn
          End If

          ' The base print reads its data from the XML property, so the file must be assigned
          ' before MyBase.Print.
          XML = strXMLFile

        End If

        ' Daten drucken
        fncReturn = MyBase.Print
        Return fncReturn

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Return EnumActionResult.Error

      Finally

        ' aus dem Property XML muss ein Wert raus (falls versehentlich gesetzt)
        If (Not String.IsNullOrEmpty(strXMLFile)) Then
          ' Only a generated XML is cleared, so an XML passed in from outside stays set for later
          ' calls.
          XML = ""
        End If
        ' temporäres XML löschen
        If (File.Exists(strXMLFile)) Then
          ' Runs after every path, including the early returns and exceptions above, so no
          ' generated file outlives the call.
          File.Delete(strXMLFile)
        End If

      End Try

    End Function
#End Region 'Print

#Region "WriteXMLFile_ZollListe"
    ''' <summary>
    ''' Writes the root element Report with a Variablen block (Firma, Monat, Jahr), then per
    ''' employee one Mitarbeiter summary element followed by one Tag element per record; all of them
    ''' are direct children of Report and linked only by Nummer.
    ''' </summary>
    Private Sub WriteXMLFile_ZollListe(pstrXMLFile As String,
                                       pDA As DataAccess,
                                       pintJahr As Integer,
                                       pintMonat As Integer,
                                       parrSelMitarbNummern As String(),
                                       ByRef prefbolDataFound As Boolean)

      prefbolDataFound = False

      Try

        Dim lstZollListen As List(Of DataObjectZollListe) = DataObjectZollListe.GetDataReportZollListe(pDA,
                                                                                                        pintJahr,
                                                                                                        pintMonat,
                                                                                                        parrSelMitarbNummern)

        ' An empty result ends the method before any file is created.
        prefbolDataFound = (lstZollListen.Count > 0)

        If (Not prefbolDataFound) Then
          Exit Sub
        End If

        ' XML aufbauen

        If (File.Exists(pstrXMLFile)) Then
          ' Removes a file at that path so the writer starts from an empty file.
          File.Delete(pstrXMLFile)
        End If

        Dim writerSettings As New XmlWriterSettings

        writerSettings.Indent = True
        writerSettings.IndentChars = ("   ")
        writerSettings.Encoding = System.Text.Encoding.UTF8

        ' Leaving the Using block early, as in the company error below, still disposes the writer.
        Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, writerSettings)

          ' The XML is created here

          writer.WriteStartDocument()

          writer.WriteComment("Datenaufbereitung Zollliste aus WinReport (" & DateTime.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

          ' 1. Das Root-Element
          writer.WriteStartElement("Report")

          ' 2. Die Variablen-Daten
          writer.WriteStartElement("Variablen")

          Dim repoWFirma As New VelvelorFirmaRepository(pDA)

          Dim strErrMsg As String = ""
          ' Errors arrive through strErrMsg instead of an exception; the caller then treats the
          ' run as having no data.
          Dim objFirma As VelvelorFirma = repoWFirma.GetByRecordNr(pDA.FirmenNr, strErrMsg)
          If (Not String.IsNullOrEmpty(strErrMsg)) Then
            Dim strMsg As String = "Fehler beim Laden der Firmen-Daten"
            CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            ' The file is already partly written at this point; resetting the flag makes Print
            ' stop and delete it.
            prefbolDataFound = False
            Exit Sub
          End If

          writer.WriteStartElement("Firma")
          writer.WriteString(objFirma.Firmenname)
          writer.WriteEndElement()

          writer.WriteStartElement("Monat")
          writer.WriteString(pintMonat.ToString)
          writer.WriteEndElement()

          writer.WriteStartElement("Jahr")
          writer.WriteString(pintJahr.ToString)
          writer.WriteEndElement()

          writer.WriteEndElement() ' 2. Die Variablen-Daten

          ' 3. Daten: Liste aller Mitarbeiter (Gruppierung)
          Dim lstNummern As List(Of String) = lstZollListen.OrderBy(Function(zl) zl.Name1).
                                                            ThenBy(Function(zl) zl.Nummer).
                                                            Select(Function(zl) zl.Nummer).
                                                            Distinct.ToList

          ' Employees are ordered by Name1 then Nummer, with duplicate numbers removed, so each
          ' appears once.
          For Each strNummer As String In lstNummern

            ' In dieser Schleife wird je Mitarbeiter deren Info geschrieben:
            ' - Summen des Monats

            ' 3.1 Daten: je Mitarbeiter Gesamt-Werte ermitteln
            Dim lstZollListenMitarb As List(Of DataObjectZollListe) = lstZollListen.Where(Function(zl) zl.Nummer = strNummer).
                                                                                    OrderBy(Function(zl) zl.TagNr).
                                                                                    ToList

            Dim intDauerSumme As Integer = 0
            ' Each record is rounded to whole minutes before summing, e.g. Dauer 7.5 h gives 450
            ' and 0.125 h gives 7.5, rounded away from zero to 8; the sum can therefore differ
            ' from rounding the total.
            lstZollListenMitarb.ForEach(Sub(zl) intDauerSumme = intDauerSumme + CInt(Math.Round(zl.Dauer * 60.0, MidpointRounding.AwayFromZero)))

            Dim intPauseSumme As Integer = 0
            lstZollListenMitarb.ForEach(Sub(zl) intPauseSumme = intPauseSumme + CInt(Math.Round(zl.Pause * 60.0, MidpointRounding.AwayFromZero)))

            Dim intDeltaSumme As Integer = intDauerSumme - intPauseSumme

            ' The decimal-hour sums are added unrounded; their ToString output further down
            ' follows the current culture's number format.
            Dim dblDauerSummeI As Double = 0  ' Industriezeit
            lstZollListenMitarb.ForEach(Sub(zl) dblDauerSummeI = dblDauerSummeI + zl.Dauer)

            Dim dblPauseSummeI As Double = 0  ' Industriezeit
            lstZollListenMitarb.ForEach(Sub(zl) dblPauseSummeI = dblPauseSummeI + zl.Pause)

            Dim dblDeltaSummeI As Double = dblDauerSummeI - dblPauseSummeI

            ' 3.2 Schreiben der Mitarbeiter-Werte in XML
            Dim zlTag As DataObjectZollListe
            ' Records are sorted by TagNr, so the Tag elements follow day order.
            For intTagCount As Integer = 0 To lstZollListenMitarb.Count - 1

              zlTag = lstZollListenMitarb(intTagCount)

              ' The summary is emitted only before the first day and closed straight away, so the
              ' Tag elements that follow are siblings of it, not children.
              If (intTagCount = 0) Then

                writer.WriteStartElement("Mitarbeiter")

                writer.WriteStartElement("Nummer")
                writer.WriteString(zlTag.Nummer)
                writer.WriteEndElement()

                writer.WriteStartElement("Name1")
                writer.WriteString(zlTag.Name1)
                writer.WriteEndElement()

                writer.WriteStartElement("DauerSumme")
                writer.WriteString(HourString(intDauerSumme))
                writer.WriteEndElement()

                writer.WriteStartElement("PausenSumme")
                writer.WriteString(HourString(intPauseSumme))
                writer.WriteEndElement()

                writer.WriteStartElement("DauerDeltaSumme")
                writer.WriteString(HourString(intDeltaSumme))
                writer.WriteEndElement()

                writer.WriteStartElement("DauerSummeMinuten")
                writer.WriteString(intDauerSumme.ToString)
                writer.WriteEndElement()

                writer.WriteStartElement("PausenSummeMinuten")
                writer.WriteString(intPauseSumme.ToString)
                writer.WriteEndElement()

                writer.WriteStartElement("DauerDeltaSummeMinuten")
                writer.WriteString(intDeltaSumme.ToString)
                writer.WriteEndElement()

                writer.WriteStartElement("DauerSummeIndustriezeit")
                writer.WriteString(dblDauerSummeI.ToString)
                writer.WriteEndElement()

                writer.WriteStartElement("PausenSummeIndustriezeit")
                writer.WriteString(dblPauseSummeI.ToString)
                writer.WriteEndElement()

                writer.WriteStartElement("DauerDeltaSummeIndustriezeit")
                writer.WriteString(dblDeltaSummeI.ToString)
                writer.WriteEndElement()

                writer.WriteEndElement()  ' Mitarbeiter
              End If

              writer.WriteStartElement("Tag")

              writer.WriteStartElement("Nummer")
              writer.WriteString(zlTag.Nummer)
              writer.WriteEndElement()

              writer.WriteStartElement("TagNr")
              writer.WriteString(zlTag.TagNr.ToString)
              writer.WriteEndElement()

              writer.WriteStartElement("Beginn")
              ' Beginn/Ende nur ausgeben, wenn gefüllt kommen und dann, wenn nicht 00:00-Null-Termin sind
              If (zlTag.Beginn <> New DateTime(1900, 1, 1)) And (zlTag.Beginn.ToString("HH:mm") <> "00:00" Or zlTag.Ende.ToString("HH:mm") <> "00:00") Then
                ' Beginn and Ende stay empty when the date is 1900-01-01 or both times are 00:00;
                ' e.g. 00:00 to 08:00 is written, 00:00 to 00:00 is not.
                writer.WriteString(zlTag.Beginn.ToString("HH:mm"))
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("Ende")
              If (zlTag.Ende <> New DateTime(1900, 1, 1)) And (zlTag.Beginn.ToString("HH:mm") <> "00:00" Or zlTag.Ende.ToString("HH:mm") <> "00:00") Then
                writer.WriteString(zlTag.Ende.ToString("HH:mm"))
              End If
              writer.WriteEndElement()

              ' Daily values use the same per-record rounding as the sums, so the day minutes add
              ' up exactly to DauerSummeMinuten.
              Dim intDauer As Integer = CInt(Math.Round(zlTag.Dauer * 60.0, MidpointRounding.AwayFromZero))
              Dim intPause As Integer = CInt(Math.Round(zlTag.Pause * 60.0, MidpointRounding.AwayFromZero))
              Dim intDelta As Integer = intDauer - intPause

              ' The decimal-hour net time is left unrounded, unlike intDelta.
              Dim dblDauerI As Double = zlTag.Dauer - zlTag.Pause  ' Industriezeit

              writer.WriteStartElement("Dauer")
              ' Zero values produce empty elements, so the report shows blanks instead of "0:00";
              ' the minute elements below follow the same rule.
              If (intDauer <> 0) Then
                writer.WriteString(HourString(intDauer))
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("Pause")
              If (intPause <> 0) Then
                writer.WriteString(HourString(intPause))
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("DauerDelta")
              If (intDelta <> 0) Then
                writer.WriteString(HourString(intDelta))
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("DauerMinuten")
              If (intDauer <> 0) Then
                writer.WriteString(intDauer.ToString)
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("PauseMinuten")
              If (intPause <> 0) Then
                writer.WriteString(intPause.ToString)
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("DauerDeltaMinuten")
              If (intDelta <> 0) Then
                writer.WriteString(intDelta.ToString)
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("DauerIndustrieZeit")
              ' The decimal-hour fields depend on the rounded minutes, e.g. Dauer 0.004 h rounds
              ' to 0 minutes and this element stays empty.
              If (intDauer <> 0) Then
                writer.WriteString(zlTag.Dauer.ToString)
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("PauseIndustrieZeit")
              If (intPause <> 0) Then
                writer.WriteString(zlTag.Pause.ToString)
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("DauerDeltaIndustrieZeit")
              If (intDelta <> 0) Then
                writer.WriteString(dblDauerI.ToString)
              End If
              writer.WriteEndElement()

              writer.WriteStartElement("Bemerkung")
              ' Several remarks for one day are merged into a single comma-separated string.
              writer.WriteString(String.Join(", ", zlTag.Bemerkungen))
              writer.WriteEndElement()

              writer.WriteEndElement() ' Tag

            Next intTagCount

          Next strNummer

          ' Das Root-Element schließen
          writer.WriteEndElement()

          ' Flushes the buffered output so the file is complete before Print passes it to the base
          ' print.
          writer.Flush()
          writer.Close()

        End Using

      Catch ex As Exception
        ' Any exception counts as no data, so Print returns without printing and removes the
        ' partial file.
        prefbolDataFound = False
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

    End Sub
#End Region 'WriteXMLFile_ZollListe

  End Class

End Namespace
