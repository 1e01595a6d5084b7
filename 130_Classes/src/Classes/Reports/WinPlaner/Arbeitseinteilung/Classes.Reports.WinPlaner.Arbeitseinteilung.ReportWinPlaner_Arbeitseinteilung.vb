' Builds the data set for the Arbeitseinteilung reports, whose two variants below differ only in
' formula section, template files and sample XML. GetFields reads the report XML and makes sure
' the Projekt, Mitarbeiter and Fahrzeug tables exist. It turns their rows into objects and then
' fills a wide ProjektGruppe table in which each row carries up to AnzSpalten projects side by
' side. ProjekteHinzufuegen is called twice, first for standard projects and then for the rest, so
' the two kinds never share a row. The column count comes from the report variable AnzSpalten,
' which is read once and cached.
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting

Namespace Classes.Reports.WinPlaner.Arbeitseinteilung
    ''' <summary>
    ''' Holds all data handling for the Arbeitseinteilung reports. Subclasses add only their formula
    ''' section, default templates and sample XML path.
    ''' </summary>
    Public MustInherit Class ReportWinPlaner_ArbeitseinteilungBaseClass
        Inherits LLReportBaseClass

        ''' <summary>
        ''' Number of column sets built into ProjektGruppe. An AnzSpalten above this would address
        ''' columns such as ProjektNr11 that do not exist, so the row assignment would throw.
        ''' </summary>
        Public Const MaxAnzSpalten As Integer = 10

        ''' <summary>
        ''' -1 means not yet read. Any value of 0 or more is cached for the lifetime of the object.
        ''' </summary>
        Private _AnzSpalten As Integer = -1
        Public ReadOnly Property AnzSpalten As Integer
            Get
                ' The field is set to 0 before the lookup, so if reading the variable throws,
                ' later reads return 0 instead of trying again.
                If _AnzSpalten < 0 Then
                    _AnzSpalten = 0
                    With GetVariables()
                        _AnzSpalten = .Item("AnzSpalten")
                    End With
                End If
                Return _AnzSpalten
            End Get
        End Property

        ''' <summary>
        ''' Returns the filled DataSet. On any exception it shows the error dialog and returns the
        ''' empty DataSet created at the start, so callers always receive a DataSet.
        ''' </summary>
        Public Overrides Function GetFields() As Object
            Dim returnValue As Object = New DataSet
            Try
                Dim ds As DataSet = New DataSet()
                ' ReadXml infers tables and columns from the XML, so a table with no elements in
                ' it is absent and is created below.
                ds.ReadXml(XML)

                Dim dt As DataTable

                ' An empty table with the expected columns lets the loop below run zero times and
                ' gives the relations a PrjNr column to bind to.
                If IsNothing(ds.Tables("Projekt")) Then
                    'Create tbl
                    ds.Tables.Add(New DataTable("Projekt"))

                    dt = ds.Tables("Projekt")
                    ' The third argument is the column expression; an empty one keeps this a plain
                    ' stored column.
                    dt.Columns.Add("PrjNr", Type.GetType("System.String"), "")
                    dt.Columns.Add("StdPrj", Type.GetType("System.String"), "")
                    dt.Columns.Add("Suchbegriff", Type.GetType("System.String"), "")
                    dt.Columns.Add("Notizen", Type.GetType("System.String"), "")
                    dt.Columns.Add("Infotext", Type.GetType("System.String"), "")
                    dt.Columns.Add("PrjStart", Type.GetType("System.String"), "")
                End If

                Dim lisProjekte As New List(Of Projekt)

                For Each row As DataRow In ds.Tables("Projekt").Rows
                    ' Flags arrive as text, and only "true" in any letter case counts as True, so
                    ' "1", "yes" or an empty value become False.
                    Dim proj As New Projekt With
                    {
                        .PrjNr = DataAccess.CStr(row.Item("PrjNr")),
                        .StdPrj = String.Equals(DataAccess.CStr(row.Item("StdPrj")), "true", StringComparison.InvariantCultureIgnoreCase),
                        .Suchbegriff = DataAccess.CStr(row.Item("Suchbegriff")),
                        .Notizen = DataAccess.CStr(row.Item("Notizen")),
                        .Infotext = DataAccess.CStr(row.Item("Infotext")),
                        .PrjStart = DataAccess.CStr(row.Item("PrjStart"))
                       }
                    lisProjekte.Add(proj)
                Next

                If IsNothing(ds.Tables("Mitarbeiter")) Then
                    'Create tbl
                    ds.Tables.Add(New DataTable("Mitarbeiter"))

                    dt = ds.Tables("Mitarbeiter")
                    dt.Columns.Add("Dauer", Type.GetType("System.String"), "")
                    dt.Columns.Add("Name", Type.GetType("System.String"), "")
                    dt.Columns.Add("Nummer", Type.GetType("System.String"), "")
                    dt.Columns.Add("PrjNr", Type.GetType("System.String"), "")
                    dt.Columns.Add("BL", Type.GetType("System.String"), "")
                    dt.Columns.Add("TL", Type.GetType("System.String"), "")
                End If

                Dim lisMitarb As New List(Of Mitarbeiter)
                For Each row As DataRow In ds.Tables("Mitarbeiter").Rows
                    Dim mit As New Mitarbeiter With
                    {
                        .Dauer = DataAccess.CStr(row.Item("Dauer")),
                        .Name = DataAccess.CStr(row.Item("Name")),
                        .Nummer = DataAccess.CStr(row.Item("Nummer")),
                        .PrjNr = DataAccess.CStr(row.Item("PrjNr")),
                        .BL = String.Equals(DataAccess.CStr(row.Item("BL")), "true", StringComparison.InvariantCultureIgnoreCase),
                        .TL = String.Equals(DataAccess.CStr(row.Item("TL")), "true", StringComparison.InvariantCultureIgnoreCase)
                       }
                    lisMitarb.Add(mit)
                Next

                If IsNothing(ds.Tables("Fahrzeug")) Then
                    'Create tbl
                    ds.Tables.Add(New DataTable("Fahrzeug"))

                    dt = ds.Tables("Fahrzeug")
                    dt.Columns.Add("Dauer", Type.GetType("System.String"), "")
                    dt.Columns.Add("FahrzeugBezeichnung", Type.GetType("System.String"), "")
                    dt.Columns.Add("PrjNr", Type.GetType("System.String"), "")
                End If

                Dim lisFahrzeuge As New List(Of Fahrzeug)
                For Each row As DataRow In ds.Tables("Fahrzeug").Rows
                    Dim fahrz As New Fahrzeug With
                    {
                        .Dauer = DataAccess.CStr(row.Item("Dauer")),
                        .FahrzeugBezeichnung = DataAccess.CStr(row.Item("FahrzeugBezeichnung")),
                        .PrjNr = DataAccess.CStr(row.Item("PrjNr"))
                       }
                    lisFahrzeuge.Add(fahrz)
                Next

                ' By default this relation also adds a unique constraint on Projekt.PrjNr and a
                ' foreign key on Mitarbeiter.PrjNr. Duplicate project numbers, or an employee row
                ' whose PrjNr has no project, make Add throw, and the method ends in the Catch.
                Dim relProjektMitarbeiter As DataRelation = New DataRelation("Projekt_Mitarbeiter",
                                                                             ds.Tables("Projekt").Columns("PrjNr"),
                                                                             ds.Tables("Mitarbeiter").Columns("PrjNr"))
                ds.Relations.Add(relProjektMitarbeiter)

                ' The same constraints apply to vehicles: a Fahrzeug row whose PrjNr has no
                ' project makes this Add throw.
                Dim relProjektFahrzeug As DataRelation = New DataRelation("Projekt_Fahrzeug",
                                                                             ds.Tables("Projekt").Columns("PrjNr"),
                                                                             ds.Tables("Fahrzeug").Columns("PrjNr"))
                ds.Relations.Add(relProjektFahrzeug)

                ' Column set i (1 to 10) holds the i-th project of a row, 15 columns per set and
                ' 150 in total, named like ProjektNr3 or MitarbeiterDauer3.
                Dim dtProjektGruppe As New DataTable("ProjektGruppe")

                For i As Integer = 1 To MaxAnzSpalten
                    dtProjektGruppe.Columns.Add("ProjektNr" & i.ToString(), Type.GetType("System.String"), "")
                    ' Reparatur and StdPrj are the only Boolean columns; all others hold text.
                    dtProjektGruppe.Columns.Add("Reparatur" & i.ToString(), Type.GetType("System.Boolean"), "")
                    dtProjektGruppe.Columns.Add("StdPrj" & i.ToString(), Type.GetType("System.Boolean"), "")
                    dtProjektGruppe.Columns.Add("Bezeichnung" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("Notizen" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("Infotext" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("PrjStart" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("Bauleiter" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("BauleiterDauer" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("TechnLeiter" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("TechnLeiterDauer" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("Mitarbeiter" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("MitarbeiterDauer" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("Fahrzeuge" & i.ToString(), Type.GetType("System.String"), "")
                    dtProjektGruppe.Columns.Add("FahrzeugeDauer" & i.ToString(), Type.GetType("System.String"), "")
                Next
                ds.Tables.Add(dtProjektGruppe)

                ' Both filters keep the input order. Because each call starts a fresh row, a
                ' partly filled last row of standard projects is never topped up with customer
                ' projects.
                Dim lisStandardProjekte As List(Of Projekt) = lisProjekte.Where(Function(p As Projekt) p.StdPrj).ToList()
                ProjekteHinzufuegen(dtProjektGruppe, lisStandardProjekte, lisMitarb, lisFahrzeuge)

                Dim lisKundenProjekte As List(Of Projekt) = lisProjekte.Where(Function(p As Projekt) Not p.StdPrj).ToList()
                ProjekteHinzufuegen(dtProjektGruppe, lisKundenProjekte, lisMitarb, lisFahrzeuge)

                returnValue = ds
            Catch ex As Exception
                Global.Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try
            Return returnValue
        End Function

        ''' <summary>
        ''' Spreads plisProjekte over new rows of pdtProjektGruppe in list order, AnzSpalten per
        ''' row. It fills each project's column set from the project and from its matching employees
        ''' and vehicles.
        ''' </summary>
        Private Sub ProjekteHinzufuegen(ByVal pdtProjektGruppe As DataTable, ByVal plisProjekte As List(Of Projekt), ByVal plisMitarb As List(Of Mitarbeiter), ByVal plisFahrzeuge As List(Of Fahrzeug))
            Dim row As DataRow = Nothing
            ' cnt is the 1-based column set for the current project; starting at 0 forces a new
            ' row for the first project.
            Dim cnt As Integer = 0
            For Each proj In plisProjekte
                'Neue Gruppe
                If cnt <= 0 Or cnt > AnzSpalten Then
                    ' With AnzSpalten = 3 and seven projects, the rows get projects 1–3, 4–6 and
                    ' 7. With AnzSpalten = 0, the test cnt > 0 is true every time, so each project
                    ' gets its own row in set 1.
                    row = pdtProjektGruppe.NewRow()
                    pdtProjektGruppe.Rows.Add(row)
                    cnt = 1 'first col of group
                End If

                'Track which proj go to which col
                row("ProjektNr" & cnt.ToString()) = If(proj.StdPrj, proj.PrjNr, Mid(proj.PrjNr, 2))
                ' Customer project numbers lose their first character, and only a leading R marks
                ' a repair. R4711 gives ProjektNr 4711 with Reparatur True; K4711 gives 4711 with
                ' False. Standard numbers stay whole and are never repairs.
                row("Reparatur" & cnt.ToString()) = Not proj.StdPrj AndAlso Left(proj.PrjNr, 1) = "R"
                row("StdPrj" & cnt.ToString()) = proj.StdPrj
                row("Bezeichnung" & cnt.ToString()) = proj.Suchbegriff
                row("Notizen" & cnt.ToString()) = proj.Notizen
                row("Infotext" & cnt.ToString()) = proj.Infotext
                row("PrjStart" & cnt.ToString()) = proj.PrjStart

                'Filter:
                Dim lisMitarbProj = plisMitarb.Where(Function(m As Mitarbeiter) String.Equals(m.PrjNr, proj.PrjNr, StringComparison.InvariantCultureIgnoreCase)).ToList()
                ' Matching by PrjNr ignores case, and every project scans the full employee and
                ' vehicle lists again.
                Dim lisFahrzProj = plisFahrzeuge.Where(Function(f As Fahrzeug) String.Equals(f.PrjNr, proj.PrjNr, StringComparison.InvariantCultureIgnoreCase)).ToList()
                ' Only the first employee flagged BL fills the Bauleiter columns. Any further BL
                ' employee appears nowhere, because the plain list below excludes everyone flagged
                ' BL or TL. An employee with both flags fills both leader slots.
                Dim mitBL = lisMitarbProj.FirstOrDefault(Function(m As Mitarbeiter) m.BL)

                ' If a project has no leader, these columns keep DBNull rather than an empty
                ' string.
                If Not IsNothing(mitBL) Then
                    row("Bauleiter" & cnt.ToString()) = mitBL.Name
                    row("BauleiterDauer" & cnt.ToString()) = mitBL.Dauer
                End If

                Dim mitTL = lisMitarbProj.FirstOrDefault(Function(m As Mitarbeiter) m.TL)

                If Not IsNothing(mitTL) Then
                    row("TechnLeiter" & cnt.ToString()) = mitTL.Name
                    row("TechnLeiterDauer" & cnt.ToString()) = mitTL.Dauer
                End If

                Dim sMitarb As String = ""
                Dim sMitarbDauer As String = ""
                ' Names and durations are joined with carriage returns so that line n of
                ' MitarbeiterDauer belongs to line n of Mitarbeiter. For example, employees A (4)
                ' and B (2) give "A" CR "B" and "4" CR "2".
                For Each mitarb In lisMitarbProj.Where(Function(m As Mitarbeiter) Not m.BL And Not m.TL).ToList()
                    sMitarb &= mitarb.Name & vbCr
                    sMitarbDauer &= mitarb.Dauer & vbCr
                Next
                ' TrimEnd removes the trailing separator, and also any trailing run left by empty
                ' last entries. A project with no plain employees gets an empty string, not
                ' DBNull.
                row("Mitarbeiter" & cnt.ToString()) = sMitarb.TrimEnd(vbCr)
                row("MitarbeiterDauer" & cnt.ToString()) = sMitarbDauer.TrimEnd(vbCr)

                Dim sFahrzeuge As String = ""
                Dim sFahrzeugeDauer As String = ""
                ' Vehicles have no leader flags, so every vehicle of the project is listed, joined
                ' the same way.
                For Each f In lisFahrzProj
                    sFahrzeuge &= f.FahrzeugBezeichnung & vbCr
                    sFahrzeugeDauer &= f.Dauer & vbCr
                Next
                row("Fahrzeuge" & cnt.ToString()) = sFahrzeuge.TrimEnd(vbCr)
                row("FahrzeugeDauer" & cnt.ToString()) = sFahrzeugeDauer.TrimEnd(vbCr)

                ' Once cnt passes AnzSpalten, the next project opens a new row.
                cnt += 1
            Next
        End Sub

    End Class


    ''' <summary>
    ''' Variant with its own section, the Arbeitseinteilung_Hoch_A4 templates and the sample file
    ''' Arbeitseinteilung_Hoch.xml; all data handling is inherited.
    ''' </summary>
    Public Class ReportWinPlaner_Arbeitseinteilung_Hoch_A4
        Inherits ReportWinPlaner_ArbeitseinteilungBaseClass

        ''' <summary>
        ''' Built on the first read of FormulaDefaultEntries; every later read returns this same
        ''' list instance.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                ' The section name is fixed text followed by the module constant, so it changes
                ' whenever that constant does.
                Return "WinPlaner Arbeitseinteilung_Hoch_A4 WinReport" & ModulCollection.ModulWinPlaner_Arbeitseinteilung_Hoch_A4
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    ' Entry 1 is the standard layout and entry 50 the layout with project notes.
                    ' Both paths are relative to DefaultReportFilePath and carry this class's
                    ' module and section.
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Arbeitseinteilung_Hoch_A4.lst"), True, ModulCollection.ModulWinPlaner_Arbeitseinteilung_Hoch_A4, FormulaSection))
                    _FormulaDefaultEntries.Add(New ReportFile(50, "mit Projekt-Notizen", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Arbeitseinteilung_Hoch_Notizen_A4.lst"), True, ModulCollection.ModulWinPlaner_Arbeitseinteilung_Hoch_A4, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function GetDefaultXML() As String
            ' The sample data path is relative to DefaultXMLFilePath.
            Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\Arbeitseinteilung_Hoch.xml")
        End Function
    End Class

    ''' <summary>
    ''' Same as the Hoch variant but with the Arbeitseinteilung_A4 templates and the sample file
    ''' Arbeitseinteilung.xml.
    ''' </summary>
    Public Class ReportWinPlaner_Arbeitseinteilung_A4
        Inherits ReportWinPlaner_ArbeitseinteilungBaseClass

        ''' <summary>
        ''' Stays Nothing until FormulaDefaultEntries is first read; after that it is reused.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner Arbeitseinteilung_A4 WinReport" & ModulCollection.ModulWinPlaner_Arbeitseinteilung_A4
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    ' Numbers 1 and 50 name the standard and notes layouts, as in the Hoch
                    ' variant.
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Arbeitseinteilung_A4.lst"), True, ModulCollection.ModulWinPlaner_Arbeitseinteilung_A4, FormulaSection))
                    _FormulaDefaultEntries.Add(New ReportFile(50, "mit Projekt-Notizen", IO.Path.Combine(DefaultReportFilePath, "WinPlaner\Arbeitseinteilung_Notizen_A4.lst"), True, ModulCollection.ModulWinPlaner_Arbeitseinteilung_A4, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function GetDefaultXML() As String
            Return IO.Path.Combine(DefaultXMLFilePath, "WinPlaner\Arbeitseinteilung.xml")
        End Function
    End Class
End Namespace
