' Builds the data for the daily work-assignment report. It takes the base class dataset and
' derives a key from project number and date, which links each Mitarbeiter and Fahrzeug row to its
' Projekt row. It then fills each project with a heading, a repair flag, and newline-separated
' lists of employee names and vehicle names. The layout file and the default XML path are fixed
' for this module.
Imports System.Data
Imports System.Windows
Imports Common.VB.Dialogs
Imports Common

Namespace Classes.Reports
    ''' <summary>
    ''' Drucken Tagesplanung
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ReportWinPlaner_Tagesplanung
        Inherits LLReportBaseClass

#Region "Properties"

        ''' <summary>
        ''' Built on the first read of FormulaDefaultEntries and reused after that, so every read
        ''' returns the same list instance.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                ' The section name is the fixed report title, then " WinReport", then the module
                ' constant. The default ReportFile entry is created with this same name.
                Return "WinPlaner Tagesplanung" & " " & "WinReport" & ModulCollection.ModulWinPlaner_Tagesplanung
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
            Get
                ' Builds the list only once. It holds a single "Standard" entry that points to
                ' WinPlaner\Tagesplanung.lst under DefaultReportFilePath.
                If IsNothing(Me._FormulaDefaultEntries) Then
                    Me._FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
                    Me._FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(Me.DefaultReportFilePath, "WinPlaner\Tagesplanung.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_Tagesplanung, Me.FormulaSection))
                End If

                Return Me._FormulaDefaultEntries
            End Get
        End Property

#End Region

#Region "Constructor"


#End Region

#Region "Destructor"

#End Region

#Region "Methods"
        ''' <summary>
        ''' Liefert den Dateinamen des LL-Dokuments
        ''' </summary>
        ''' <returns>Filename</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultXML() As String

            ' The default data file is WinPlaner\Tagesplanung.xml, placed under
            ' DefaultXMLFilePath.
            GetDefaultXML = IO.Path.Combine(Me.DefaultXMLFilePath, "WinPlaner\Tagesplanung.xml")

        End Function

        ''' <summary>
        ''' Liefert Abstack
        ''' </summary>
        ''' <returns>Abstack. Wenn etwas nicht stimmt Nothing</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetFields() As Object

            ' The result starts as an empty DataSet. Any exception below therefore leaves the
            ' caller with an empty DataSet after the error dialog.
            GetFields = New DataSet

            Try

                ' The base dataset must contain the tables Projekt, Mitarbeiter and Fahrzeug, each
                ' with Datum and ProjektNr columns. A missing table or column throws, and the code
                ' ends in the Catch block.
                Dim ds As DataSet = CType(MyBase.GetFields, DataSet)

                ' The expression argument is empty, so these are ordinary writable columns and not
                ' computed ones.
                ds.Tables("Projekt").Columns.Add("RefKey", Type.GetType("System.String"), "")
                ds.Tables("Projekt").Columns.Add("PrjNr", Type.GetType("System.String"), "")
                ds.Tables("Projekt").Columns.Add("IstReparatur", Type.GetType("System.Boolean"), "")
                ds.Tables("Projekt").Columns.Add("Ueberschrift", Type.GetType("System.String"), "")
                ds.Tables("Projekt").Columns.Add("Mitarbeiter", Type.GetType("System.String"), "")
                ds.Tables("Projekt").Columns.Add("Fahrzeuge", Type.GetType("System.String"), "")

                ds.Tables("Mitarbeiter").Columns.Add("RefKey", Type.GetType("System.String"), "")
                ds.Tables("Fahrzeug").Columns.Add("RefKey", Type.GetType("System.String"), "")

                Dim tmpDateString As String = ""
                Dim tmpDate As Date

                ' The key is ProjektNr, "_", then Datum reordered from dd.MM.yyyy to yyyyMMdd. For
                ' example, "R123" on day 07 of month 02 of year Y gives "R123_Y0207".
                For Each row As System.Data.DataRow In ds.Tables("Projekt").Rows
                    ' ParseExact accepts only the exact pattern dd.MM.yyyy. Any other text,
                    ' including an empty value, throws FormatException, and the whole dataset is
                    ' abandoned.
                    tmpDate = Date.ParseExact(row("Datum").ToString, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)

                    tmpDateString = row("ProjektNr").ToString & "_" & tmpDate.ToString("yyyyMMdd", New System.Globalization.CultureInfo("de-DE"))

                    row("RefKey") = tmpDateString
                Next

                ' Employees get the same key format, so that the relation below can match them to
                ' their project.
                For Each row As System.Data.DataRow In ds.Tables("Mitarbeiter").Rows
                    tmpDate = Date.ParseExact(row("Datum").ToString, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)

                    tmpDateString = row("ProjektNr").ToString & "_" & tmpDate.ToString("yyyyMMdd", New System.Globalization.CultureInfo("de-DE"))

                    row("RefKey") = tmpDateString
                Next

                For Each row As System.Data.DataRow In ds.Tables("Fahrzeug").Rows
                    tmpDate = Date.ParseExact(row("Datum").ToString, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)

                    tmpDateString = row("ProjektNr").ToString & "_" & tmpDate.ToString("yyyyMMdd", New System.Globalization.CultureInfo("de-DE"))

                    row("RefKey") = tmpDateString
                Next

                ' Adding a relation also creates constraints on the keys. Two projects with the
                ' same number and date, or a child row whose key has no project, make Add throw.
                ' This is why the keys must be filled in before the relations exist.
                Dim rel As DataRelation = New DataRelation("Projekt_Mitarbeiter", ds.Tables("Projekt").Columns("RefKey"), ds.Tables("Mitarbeiter").Columns("RefKey"))
                ds.Relations.Add(rel)

                rel = New DataRelation("Projekt_Fahrzeug", ds.Tables("Projekt").Columns("RefKey"), ds.Tables("Fahrzeug").Columns("RefKey"))
                ds.Relations.Add(rel)

                Dim ma As String
                Dim mas As String
                Dim tmpPrjNr As String

                ' A second pass over the projects is needed, because GetChildRows only works once
                ' both relations are in place.
                For Each row As System.Data.DataRow In ds.Tables("Projekt").Rows
                    tmpPrjNr = row("ProjektNr").ToString
                    If Not String.IsNullOrEmpty(tmpPrjNr) Then
                        ' Drops the leading character, so "R123" becomes "123".
                        tmpPrjNr = tmpPrjNr.Substring(1)
                    End If

                    row("PrjNr") = tmpPrjNr

                    Dim isRep As Boolean = False

                    Dim tmpPrjNrC As String = row("ProjektNr").ToString
                    If Not String.IsNullOrEmpty(tmpPrjNrC) Then
                        ' Only the first character decides the repair flag. "R" or "r" marks a
                        ' repair project.
                        tmpPrjNrC = tmpPrjNrC.Substring(0, 1)
                    End If

                    If String.Equals(tmpPrjNrC, "R", StringComparison.InvariantCultureIgnoreCase) Then
                        isRep = True
                    End If

                    row("IstReparatur") = isRep

                    tmpDate = Date.ParseExact(row("Datum").ToString, "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)

                    ' The heading has two lines. The first is the date, with German weekday and
                    ' month names. The second reads "für Reparatur-Projekt 123" or "für Projekt
                    ' 123".
                    Dim tmp As String = "Arbeitseinteilung für " & tmpDate.ToString("dddd, d. MMMM yyyy", New System.Globalization.CultureInfo("de-DE")) & vbNewLine
                    tmp = tmp & "für " & If(isRep, "Reparatur-", "") & "Projekt " & tmpPrjNr
                    row("Ueberschrift") = tmp


                    ma = ""
                    ' Each child name is followed by a newline, so a non-empty list ends with a
                    ' trailing line break. A project with no children gets an empty string.
                    For Each rowChild In row.GetChildRows("Projekt_Mitarbeiter")
                        ma = ma & rowChild("Name").ToString & vbNewLine
                    Next
                    row("Mitarbeiter") = ma

                    mas = ""
                    For Each rowChild In row.GetChildRows("Projekt_Fahrzeug")
                        mas = mas & rowChild("FahrzeugBezeichnung").ToString & vbNewLine
                    Next
                    row("Fahrzeuge") = mas
                Next

                GetFields = ds

            Catch ex As Exception
                ' Shows the exception, and the function then returns the empty DataSet set at the
                ' start.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Function


#End Region

    End Class


End Namespace
