' Prints the list of running projects through an external report program.
' WriteXMLFile_LaufendeProjekte turns the project evaluations, with their invoices and bookings,
' into a DataSet of four tables. The DataSet is linked by ProjektNr and saved as XML together with
' its schema. DruckListenLadenAsync loads the available report files once and keeps them in a
' shared field. LaufendeProjekteDrucken chains these steps: it finds report module 7001, writes
' the XML into the temp folder, then starts the report process with the file paths on its command
' line.
Imports System.Windows
Imports System.IO
Imports LIC_Check_Interfaces
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting

Public Class Drucken

    ''' <summary>
    ''' Cache of report files shared by all callers. It is filled on the first call to
    ''' DruckListenLadenAsync and is never cleared here, so later changes to the report list are not
    ''' seen.
    ''' </summary>
    Private Shared _ReportFiles As List(Of Reporting.ReportFile)


#Region "XML - Projekte drucken"

    ''' <summary>
    ''' Builds tables in a fixed order: the variables table, projects, invoices, bookings, and then
    ''' the relations. Both tables of a relation must already be in the DataSet when the relation is
    ''' created.
    ''' </summary>
    Private Shared Sub WriteXMLFile_LaufendeProjekte(pstrXMLFilePath As String,
                                                     plisProjekte As List(Of DataClasses.Projektauswertung),
                                                     pbolMitBuchungen As Boolean)

        ' The MitBuchungen flag goes to the report as a one-row table, next to the data tables.
        Dim dtVariables As New DataTable("Variablen")
        dtVariables.Columns.Add("MitBuchungen", GetType(Boolean))
        Dim drV = dtVariables.NewRow
        drV("MitBuchungen") = pbolMitBuchungen
        dtVariables.Rows.Add(drV)

        Dim ds As New DataSet
        ds.Tables.Add(dtVariables)

        Dim dt As New DataTable("Projektartenauswertung")
        With dt.Columns
            .Add("ProjektNr", GetType(String))
            .Add("PrjArt", GetType(String))
            .Add("PrjNr", GetType(String))
            .Add("Reparatur", GetType(Boolean))
            .Add("Suchbegriff", GetType(String))
            .Add("StundenPlan", GetType(Double))
            .Add("StundenIst", GetType(Double))
            .Add("StundenRest", GetType(Double))
            .Add("KostenKalk", GetType(Double))
            .Add("Erbracht", GetType(Double))
            .Add("VerlustGewinn", GetType(Double))
            .Add("RestauftragSumme", GetType(Double))
            .Add("Berechnet", GetType(Double))
            .Add("Bezahlt", GetType(Double))
            .Add("RechnungLetzte", GetType(Date))
            .Add("Bemerkung", GetType(String))
            .Add("Status", GetType(String))
            .Add("Lohnwerte", GetType(Double))
            .Add("Bauleiter", GetType(String))
            .Add("Projektart", GetType(String))
        End With

        For Each p In plisProjekte
            Dim dicValues As New Dictionary(Of String, Object)

            ' The parent key is "P" plus the project number, so PrjNr "123" gives "P123". PrjArt,
            ' Reparatur and RestauftragSumme get fixed values, and VerlustGewinn is filled from
            ' OffenerBetrag.
            dicValues("ProjektNr") = "P" & p.PrjNr
            dicValues("PrjArt") = ""
            dicValues("PrjNr") = p.PrjNr
            dicValues("Reparatur") = False
            dicValues("Suchbegriff") = p.Suchbegriff
            dicValues("StundenPlan") = p.StundenPlan
            dicValues("StundenIst") = p.StundenIst
            dicValues("StundenRest") = p.StundenRest
            dicValues("KostenKalk") = p.KostenKalk
            dicValues("Erbracht") = p.Erbracht
            dicValues("VerlustGewinn") = p.OffenerBetrag
            dicValues("RestauftragSumme") = 0
            dicValues("Berechnet") = p.Berechnet
            dicValues("Bezahlt") = p.Bezahlt
            dicValues("RechnungLetzte") = p.RechnungLetzte
            dicValues("Bemerkung") = p.Bemerkung
            dicValues("Status") = p.Status
            dicValues("Lohnwerte") = p.Lohnwerte
            dicValues("Bauleiter") = p.Bauleiter
            dicValues("Projektart") = p.Projektart

            drV = dt.NewRow()
            ' Copies each entry into the column of the same name. A key without a matching column
            ' makes the row indexer throw. Nothing is stored as DBNull.Value, so an unset
            ' reference value such as a missing Bemerkung becomes an empty cell.
            dicValues.Keys.ToList.ForEach(Sub(strKey)
                                              drV(strKey) = If(dicValues(strKey), DBNull.Value)
                                          End Sub)

            dt.Rows.Add(drV)
        Next

        ds.Tables.Add(dt)


        dt = New DataTable("Rechnungen")
        With dt.Columns
            .Add("ProjektNr", GetType(String))
            .Add("RecordNr", GetType(Integer))
            .Add("Datum", GetType(Date))
            .Add("Kundennr", GetType(String))
            .Add("KundenName", GetType(String))
            .Add("KundenOrt", GetType(String))
            .Add("RechAdr", GetType(String))
            .Add("RepPrj", GetType(String))
            .Add("RepPrjNr", GetType(String))
            .Add("RechnungsNr", GetType(String))
            .Add("Rechnungsart", GetType(String))
            .Add("Nettobetrag", GetType(Double))
            .Add("MWSt", GetType(Double))
            .Add("LoeschMarker", GetType(Integer))
        End With

        ' Flattens the invoices of all projects and drops repeats by the element type's equality,
        ' so an invoice listed under several projects is written once.
        Dim lisR = plisProjekte.SelectMany(Function(p) p.Rechnungen).Distinct().ToList
        For Each r In lisR
            Dim dicValues As New Dictionary(Of String, Object)

            ' Invoices are linked by RepPrj joined with RepPrjNr. This must rebuild the project
            ' key, for example "P" and "123" giving "P123", or the invoice has no parent.
            dicValues("ProjektNr") = r.RepPrj & r.RepPrjNr
            dicValues("RecordNr") = r.RecordNr
            dicValues("Datum") = r.Datum
            dicValues("Kundennr") = r.Kundennr
            dicValues("KundenName") = r.KundenName
            dicValues("KundenOrt") = r.KundenOrt
            dicValues("RechAdr") = r.RechAdr
            dicValues("RepPrj") = r.RepPrj
            dicValues("RepPrjNr") = r.RepPrjNr
            dicValues("RechnungsNr") = r.RechnungsNr
            dicValues("Rechnungsart") = r.Rechnungsart
            dicValues("Nettobetrag") = r.Nettobetrag
            dicValues("MWSt") = r.MWSt
            dicValues("LoeschMarker") = r.LoeschMarker

            drV = dt.NewRow()
            dicValues.Keys.ToList.ForEach(Sub(strKey)
                                              drV(strKey) = If(dicValues(strKey), DBNull.Value)
                                          End Sub)

            dt.Rows.Add(drV)
        Next

        ds.Tables.Add(dt)

        dt = New DataTable("Buchungen")
        With dt.Columns
            .Add("ProjektNr", GetType(String))
            .Add("BuchungsNr", GetType(Integer))
            .Add("KundenNr", GetType(String))
            .Add("KundenName", GetType(String))
            .Add("KundenStraße", GetType(String))
            .Add("KundenNKZ", GetType(String))
            .Add("KundenPLZ", GetType(String))
            .Add("KundenOrt", GetType(String))
            .Add("RechnungsNr", GetType(String))
            .Add("Betrag", GetType(Double))
            .Add("MWST", GetType(Double))
            .Add("Datum", GetType(Date))
            .Add("Fälligkeit", GetType(Integer))
            .Add("SkontoZeit", GetType(Integer))
            .Add("Skonto", GetType(Double))
            .Add("Mahnstufe", GetType(Integer))
            .Add("Mahndatum", GetType(Date))
            .Add("Buchungsart", GetType(String))
            .Add("Bank", GetType(String))
            .Add("BuchungsNrBezug", GetType(Integer))
            .Add("Ausbuchen", GetType(Double))
            .Add("GrundAusgebucht", GetType(String))
            .Add("RechnungsKZ", GetType(Integer))
            .Add("Paletten", GetType(Boolean))
            .Add("MandatID", GetType(String))
            .Add("MandatDatum", GetType(Date))
        End With

        ' Bookings are flattened and de-duplicated the same way as invoices. Their ProjektNr is
        ' copied unchanged, so it must already have the "P123" form to match a project.
        Dim lisB = plisProjekte.SelectMany(Function(p) p.Buchungen).Distinct().ToList
        For Each b In lisB
            Dim dicValues As New Dictionary(Of String, Object)

            dicValues("ProjektNr") = b.ProjektNr
            dicValues("BuchungsNr") = b.BuchungsNr
            dicValues("KundenNr") = b.KundenNr
            dicValues("KundenName") = b.KundenName
            dicValues("KundenStraße") = b.KundenStraße
            dicValues("KundenNKZ") = b.KundenNKZ
            dicValues("KundenPLZ") = b.KundenPLZ
            dicValues("KundenOrt") = b.KundenOrt
            dicValues("RechnungsNr") = b.RechnungsNr
            dicValues("Betrag") = b.Betrag
            dicValues("MWST") = b.MWST
            dicValues("Datum") = b.Datum
            dicValues("Fälligkeit") = b.Fälligkeit
            dicValues("SkontoZeit") = b.SkontoZeit
            dicValues("Skonto") = b.Skonto
            dicValues("Mahnstufe") = b.Mahnstufe
            dicValues("Mahndatum") = b.Mahndatum
            dicValues("Buchungsart") = b.Buchungsart
            dicValues("Bank") = b.Bank
            dicValues("BuchungsNrBezug") = b.BuchungsNrBezug
            dicValues("Ausbuchen") = b.Ausbuchen
            dicValues("GrundAusgebucht") = b.GrundAusgebucht
            dicValues("RechnungsKZ") = b.RechnungsKZ
            dicValues("Paletten") = b.Paletten
            dicValues("MandatID") = b.MandatID
            dicValues("MandatDatum") = b.MandatDatum

            drV = dt.NewRow()
            dicValues.Keys.ToList.ForEach(Sub(strKey)
                                              drV(strKey) = If(dicValues(strKey), DBNull.Value)
                                          End Sub)

            dt.Rows.Add(drV)
        Next

        ds.Tables.Add(dt)

        ' This DataRelation constructor also creates constraints. Adding the relation therefore
        ' fails if two projects share a ProjektNr or if an invoice key has no matching project
        ' row.
        Dim relParentChild As New DataRelation("Projektartenauswertung_Rechnungen",
                                ds.Tables("Projektartenauswertung").Columns("ProjektNr"),
                                ds.Tables("Rechnungen").Columns("ProjektNr"))

        ds.Relations.Add(relParentChild)

        relParentChild = New DataRelation("Projektartenauswertung_Buchungen",
                                ds.Tables("Projektartenauswertung").Columns("ProjektNr"),
                                ds.Tables("Buchungen").Columns("ProjektNr"))

        ' The second relation checks bookings against the project keys in the same way.
        ds.Relations.Add(relParentChild)

        ' WriteSchema puts column types and both relations into the file, so the reader gets typed
        ' tables that are already linked.
        ds.WriteXml(pstrXMLFilePath, XmlWriteMode.WriteSchema)

    End Sub

#End Region

    ''' <summary>
    ''' The first call loads the report list on a thread-pool thread and stores it. Later calls
    ''' return the stored list without loading again.
    ''' </summary>
    Public Shared Async Function DruckListenLadenAsync() As Task(Of List(Of Reporting.ReportFile))

        If IsNothing(_ReportFiles) Then
            _ReportFiles = Await Task.Run(Function() WinReportHelper.DruckListenLaden(AppSettings.FirmenNr, ""))
        End If

        Return _ReportFiles

    End Function

    ''' <summary>
    ''' Async Sub cannot be awaited, so the caller continues before printing finishes. The XML file
    ''' has to be written before the report process starts, because only its path is handed over.
    ''' </summary>
    Public Shared Async Sub LaufendeProjekteDrucken(pbolMitBuchungen As Boolean, plisProjekte As List(Of DataClasses.Projektauswertung))
        Dim reportfile As Reporting.ReportFile

        Dim tmprf = Await DruckListenLadenAsync()
        ' The first report file with module "7001" is used. If none exists, a message box is shown
        ' and nothing is written or started.
        reportfile = tmprf.FirstOrDefault(Function(rf) rf.ReportModul = "7001")

        If IsNothing(reportfile) Then
            MessageBox.Show("Druckliste in Formular-Datei nicht gefunden.", "ChefInfoSystem - Fehlermeldung",
                            MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If

        Dim strLaufzettelPath As String = WinReportHelper.TempPath
        ' The temp folder is created when it is missing, because WriteXml cannot create
        ' directories.
        If Not Directory.Exists(strLaufzettelPath) Then Directory.CreateDirectory(strLaufzettelPath)

        ' The file name is fixed, so each print overwrites the previous data file.
        Dim strXMLFile As String = strLaufzettelPath & "\LaufendeProjekte.xml"

        WriteXMLFile_LaufendeProjekte(strXMLFile, plisProjekte, pbolMitBuchungen)

        ' The arguments are passed as key=value pairs separated by spaces. The title, report path
        ' and XML path are wrapped in quotes so that spaces inside them do not split the values.
        WinReportHelper.StartWinReport("Modul=" & "7001" &
                                       " FirmenNr=" & AppSettings.FirmenNr.ToString &
                                       " Modus=" & "P" &
                                       " WinTitle=" & """" & "ChefInfoSystem - Laufende Projekte" & """" &
                                       " ReportFile=" & """" & reportfile.ReportFilePath & """" &
                                       " XML=" & """" & strXMLFile & """", False)

    End Sub


End Class
