' Serializes lists of devices, scan records and protocol entries into XML report files, and reads
' device data back from an XML file into Gerät objects. The three Geräteliste/Entnahmeschein
' writers stream their output with XmlWriter after deleting any existing target file.
' WriteXMLFile_Protokoll instead builds the whole tree in memory as an XDocument and saves it at
' the end. Each writer catches its own exceptions and hands them to CdMsgBox.ShowErr, so callers
' get no return value or exception to test; only ReadXMLDemoData reports failure, through its
' Boolean result and ByRef error text. The methods share no state and can be called in any order.
Imports System.IO
Imports System.Xml
Imports CommonPlanBZP
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.Interfaces
Imports System.Xml.Linq
Imports DataObjects

Namespace Classes

Public Class XML

    ''' <summary>
    ''' Writes one Report element with a Geraet child per list entry, in list order; an empty list
    ''' still yields a file holding only the header comment and an empty Report.
    ''' </summary>
    Public Shared Sub WriteXMLFile_Geräteliste(pstrXMLFile As String, pGeräteListe As List(Of Gerät))

        Try

            ' The old file is removed before the writer opens the path, so if writing later fails
            ' the previous file is already gone and is not restored.
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' The same settings are repeated in each XmlWriter-based method: three-space
            ' indentation and UTF-8 encoding, so these reports share one layout.
            Dim Settings As New XmlWriterSettings
            Settings.Indent = True
            Settings.IndentChars = "   "
            Settings.Encoding = System.Text.Encoding.UTF8

            ' Using disposes the writer even when an exception escapes the loop, which releases
            ' the file handle before the Catch block reports the error.
            Using XMLWriter As XmlWriter = XmlWriter.Create(pstrXMLFile, Settings)

                XMLWriter.WriteStartDocument()
                XMLWriter.WriteComment("Datenaufbereitung Geräteliste aus Geräteverwaltung (WinControl) " & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")
                XMLWriter.WriteStartElement("Report")

                For Each Geraet As Gerät In pGeräteListe

                    XMLWriter.WriteStartElement("Geraet")
                    XMLWriter.WriteStartElement("SerienNr")
                    ' SerienNr is always written empty here, whatever serial number the device
                    ' holds.
                    XMLWriter.WriteString(String.Empty) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("GeraeteNr")
                    ' Device numbers get a leading G, so Nummer 17 is written as G17.
                    XMLWriter.WriteString("G" & Geraet.Nummer.ToString) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("Bezeichnung")
                    XMLWriter.WriteString(Geraet.Bezeichnung) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("Notizen")
                    XMLWriter.WriteString(Geraet.Notizen) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("Bild")
                    XMLWriter.WriteString(Geraet.BildPfad) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteEndElement() 'Geraet

                Next

                XMLWriter.WriteEndElement() 'Report
                XMLWriter.Flush()

                XMLWriter.Close()

            End Using

        Catch ex As Exception
            ' Any failure ends up here, whether it comes from the delete, the file creation or
            ' reading a list entry; the method then returns normally, and the file may be missing
            ' or incomplete.
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Produces a single withdrawal slip. One Entnahme element numbered 1 carries the date,
    ''' employee and project, and one Geraet element per device points back to that slip through
    ''' EntnahmeNr 1. The date is written as the given string without parsing.
    ''' </summary>
    Public Shared Sub WriteXMLFile_Entnahmeschein(pstrXMLFile As String, pGeräteListe As List(Of Gerät), pstrDatum As String, pstrMitarbeiter As String, pstrProjekt As String, pstrAuftrag As String)

        Try

            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            Dim Settings As New XmlWriterSettings
            Settings.Indent = True
            Settings.IndentChars = "   "
            Settings.Encoding = System.Text.Encoding.UTF8

            Using XMLWriter As XmlWriter = XmlWriter.Create(pstrXMLFile, Settings)

                XMLWriter.WriteStartDocument()
                XMLWriter.WriteComment("Datenaufbereitung Entnahmeschein aus Geräteverwaltung (WinControl) " & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")
                XMLWriter.WriteStartElement("Report")
                XMLWriter.WriteStartElement("Variablen")
                ' pstrAuftrag is stored as the slip identifier under Variablen, and this is the
                ' only place it appears in the output.
                XMLWriter.WriteStartElement("EntnahmescheinId")
                XMLWriter.WriteString(pstrAuftrag) : XMLWriter.WriteEndElement()
                XMLWriter.WriteEndElement() 'Variablen

                XMLWriter.WriteStartElement("Entnahme")
                XMLWriter.WriteStartElement("Nr")
                XMLWriter.WriteString("1") : XMLWriter.WriteEndElement()
                XMLWriter.WriteStartElement("Datum")
                XMLWriter.WriteString(pstrDatum) : XMLWriter.WriteEndElement()

                XMLWriter.WriteStartElement("Mitarbeiter")
                XMLWriter.WriteString(pstrMitarbeiter) : XMLWriter.WriteEndElement()
                XMLWriter.WriteStartElement("Projekt")
                XMLWriter.WriteString(pstrProjekt) : XMLWriter.WriteEndElement()

                XMLWriter.WriteEndElement() 'Entnahme

                ' Device elements follow the Entnahme element instead of nesting inside it; the
                ' shared EntnahmeNr value is what links them.
                For Each Geraet As Gerät In pGeräteListe

                    XMLWriter.WriteStartElement("Geraet")
                    XMLWriter.WriteStartElement("EntnahmeNr")
                    XMLWriter.WriteString("1") : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("GeraeteNr")
                    ' Unlike the other two writers, GeraeteNr here is the bare number without a G
                    ' prefix.
                    XMLWriter.WriteString(Geraet.Nummer.ToString) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("Bezeichnung")
                    XMLWriter.WriteString(Geraet.Bezeichnung) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("Notizen")
                    XMLWriter.WriteString(Geraet.Notizen) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteEndElement() 'Geraet

                Next

                XMLWriter.WriteEndElement() 'Report
                XMLWriter.Flush()

                XMLWriter.Close()

            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Writes several withdrawals at once from scan records. It first writes one Entnahme header
    ''' per withdrawal number, then every scan record as a Geraet element tagged with its
    ''' EntnahmeNr. All headers share the single pstrDatum, while employee name and slip id come
    ''' from the record that opened each withdrawal.
    ''' </summary>
    Public Shared Sub WriteXMLFile_EntnahmescheinPro(pstrXMLFile As String, pGeräteListe As List(Of ScanData), pstrDatum As String)

        Try

            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            Dim Settings As New XmlWriterSettings
            Settings.Indent = True
            Settings.IndentChars = "   "
            Settings.Encoding = System.Text.Encoding.UTF8

            Using XMLWriter As XmlWriter = XmlWriter.Create(pstrXMLFile, Settings)

                XMLWriter.WriteStartDocument()
                XMLWriter.WriteComment("Datenaufbereitung Entnahmeschein aus Geräteverwaltung (WinControl) " & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")
                XMLWriter.WriteStartElement("Report")
                ' Running maximum of the withdrawal numbers that already have a header; because it
                ' starts at 0, records with an EntnahmeNr of 0 or below never produce a header.
                Dim lngEntnahmeNr As Integer = 0

                For Each ScanData As ScanData In pGeräteListe

                    ' A header is written only when the number rises above every number seen so
                    ' far, so each withdrawal gets exactly one header only if the list is sorted
                    ' by EntnahmeNr ascending. Example: numbers 1, 1, 2, 3 yield headers 1, 2 and
                    ' 3; numbers 2, 1 yield only header 2, and the records of withdrawal 1 then
                    ' have no header.
                    If ScanData.EntnahmeNr > lngEntnahmeNr Then
                        lngEntnahmeNr = ScanData.EntnahmeNr

                        XMLWriter.WriteStartElement("Entnahme")
                        XMLWriter.WriteStartElement("Nr")
                        XMLWriter.WriteString(ScanData.EntnahmeNr.ToString) : XMLWriter.WriteEndElement()
                        XMLWriter.WriteStartElement("Datum")
                        XMLWriter.WriteString(pstrDatum) : XMLWriter.WriteEndElement()
                        XMLWriter.WriteStartElement("Mitarbeiter")
                        XMLWriter.WriteString(ScanData.MitarbeiterName) : XMLWriter.WriteEndElement()
                        XMLWriter.WriteStartElement("EntnahmeScheinID")
                        XMLWriter.WriteString(ScanData.EntnahmeScheinID) : XMLWriter.WriteEndElement()
                        XMLWriter.WriteEndElement() 'Entnahme

                    End If

                Next

                ' A second pass over the same list is needed because all Entnahme headers must
                ' come before the Geraet elements in the Report. Every record is written here,
                ' including those whose number got no header.
                For Each ScanData As ScanData In pGeräteListe

                    XMLWriter.WriteStartElement("Geraet")
                    XMLWriter.WriteStartElement("EntnahmeNr")
                    XMLWriter.WriteString(ScanData.EntnahmeNr.ToString) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("GeraeteNr")
                    XMLWriter.WriteString("G" & ScanData.GeräteNummer.ToString) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("Bezeichnung")
                    XMLWriter.WriteString(ScanData.GeräteBezeichnung) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteStartElement("Notizen")
                    XMLWriter.WriteString(ScanData.Notizen) : XMLWriter.WriteEndElement()
                    ' The project is written per device here, whereas WriteXMLFile_Entnahmeschein
                    ' writes it once in the Entnahme element.
                    XMLWriter.WriteStartElement("Projekt")
                    XMLWriter.WriteString(ScanData.Projekt) : XMLWriter.WriteEndElement()
                    XMLWriter.WriteEndElement() 'Geraet

                Next

                XMLWriter.WriteEndElement() 'Report
                XMLWriter.Flush()

                XMLWriter.Close()

            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a protocol report. It writes a Variablen block with the time criterion and date
    ''' range, then one ProtokollEintrag per entry, then deduplicated lists of the GeräteVerwaltung
    ''' records, devices, employees and projects those entries refer to. Entries point into these
    ''' lists by key (GUID, FM_Index, employee Nummer, prefixed project number), so a report
    ''' consumer can join them. Every value passes through XMLHelper.ToXMLString with the same
    ''' format argument, whatever its type.
    ''' </summary>
    Public Shared Sub WriteXMLFile_Protokoll(pstrXMLFile As String, plisProtokollEinträge As List(Of ProtokollEintrag), penuZeitKriterium As EnumProtokollZeitKriterium, pdatDatumVon As Date?, pdatDataumBis As Date?)

        Try

            ' The tree is built entirely in memory and written only by doc.Save at the end, so a
            ' failure before that point leaves any existing file at the path untouched.
            Dim doc As New XDocument

            Dim xeReport = New XElement("Report")
            doc.Add(New XComment("Datenaufbereitung Protokoll aus Geräteverwaltung (WinControl) " & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")"), xeReport)

            Dim xeVariablen = New XElement("Variablen")
            Dim strKriterium As String = String.Empty
            ' Maps the criterion to its name as text; any value not listed, including values
            ' without a named member, becomes Kein.
            Select Case penuZeitKriterium
                Case EnumProtokollZeitKriterium.AusgabeDatum
                    strKriterium = "AusgabeDatum"
                Case EnumProtokollZeitKriterium.RückgabeDatum
                    strKriterium = "RückgabeDatum"
                Case EnumProtokollZeitKriterium.NichtVerfügbareGeräte
                    strKriterium = "NichtVerfügbareGeräte"
                Case Else
                    strKriterium = "Kein"
            End Select

            xeVariablen.Add(New XElement("Zeitkriterium", XMLHelper.ToXMLString(strKriterium, "dd.MM.yyyy HH:mm:ss")),
                            New XElement("DatumVon", XMLHelper.ToXMLString(pdatDatumVon, "dd.MM.yyyy HH:mm:ss")),
                            New XElement("DatumBis", XMLHelper.ToXMLString(pdatDataumBis, "dd.MM.yyyy HH:mm:ss")))
            xeReport.Add(xeVariablen)

            ' Collects the distinct GeräteVerwaltung records from both Auslagerung and
            ' AuslagerungVorher of every entry into one list keyed by GUID. The first record with
            ' a given GUID is kept, and later ones with that GUID are dropped even if their other
            ' fields differ. Shared String.Equals treats two Nothing GUIDs as equal. Each check
            ' scans the list built so far.
            Dim lisGv As New List(Of GeräteVerwaltung)
            For Each GVEintrag As GeräteVerwaltung In (From pe In plisProtokollEinträge Select pe.Auslagerung)
                If IsNothing(lisGv.FirstOrDefault(Function(gv) String.Equals(gv.GUID, GVEintrag.GUID))) Then
                    lisGv.Add(GVEintrag)
                End If
            Next

            ' Previous records go into the same list after the current ones, so a GUID that
            ' appears in both roles is written once, in the place of its first appearance as
            ' Auslagerung.
            For Each GVEintrag As GeräteVerwaltung In (From pe In plisProtokollEinträge Select pe.AuslagerungVorher)
                If IsNothing(lisGv.FirstOrDefault(Function(gv) String.Equals(gv.GUID, GVEintrag.GUID))) Then
                    lisGv.Add(GVEintrag)
                End If
            Next

            ' Devices are deduplicated by FM_Index with the same rule that the first occurrence
            ' wins.
            Dim lisGeräte As New List(Of Gerät)
            For Each Gerät As Gerät In (From pe In plisProtokollEinträge Select peG = pe.Gerät)
                If IsNothing(lisGeräte.FirstOrDefault(Function(g) g.FM_Index = Gerät.FM_Index)) Then
                    lisGeräte.Add(Gerät)
                End If
            Next

            ' Employees from Mitarb and MitarbVorher share one list keyed by Nummer, so an
            ' employee who appears in both roles is written only once.
            Dim lisMitarbeiter As New List(Of Mitarbeiter)
            For Each MA As Mitarbeiter In (From pe In plisProtokollEinträge Select pe.Mitarb)
                If IsNothing(lisMitarbeiter.FirstOrDefault(Function(m) String.Equals(m.Nummer, MA.Nummer))) Then
                    lisMitarbeiter.Add(MA)
                End If
            Next

            For Each MA As Mitarbeiter In (From pe In plisProtokollEinträge Select pe.MitarbVorher)
                If IsNothing(lisMitarbeiter.FirstOrDefault(Function(m) String.Equals(m.Nummer, MA.Nummer))) Then
                    lisMitarbeiter.Add(MA)
                End If
            Next

            Dim lisProjekte As New List(Of Projekt)
            ' Projects count as the same only when both PrjNr and Reparatur match, so the P and R
            ' variants of one number stay separate. VB string equality here also treats a Nothing
            ' PrjNr and an empty PrjNr as equal.
            For Each Projekt As Projekt In (From pe In plisProtokollEinträge Select peP = pe.Projekt)
                If IsNothing(lisProjekte.FirstOrDefault(Function(p) p.PrjNr = Projekt.PrjNr And p.Reparatur = Projekt.Reparatur)) Then
                    lisProjekte.Add(Projekt)
                End If
            Next

            ' The comment separators only structure the file for human readers; the element order
            ' in the Report is entries, GeräteVerwaltung, Gerät, Mitarbeiter, Projekt.
            xeReport.Add(New XComment("--------------------------------------------"))
            xeReport.Add(New XComment("ProtokollEintrag"))
            xeReport.Add(New XComment("--------------------------------------------"))
            For Each PE As ProtokollEintrag In plisProtokollEinträge
                Dim xePE = New XElement("ProtokollEintrag")
                xePE.Add(New XElement("AusgelagertAm", XMLHelper.ToXMLString(PE.AusgelagertAm, "dd.MM.yyyy HH:mm:ss")))
                ' Referenced records are written here by key only; their full data appears once in
                ' the sections below.
                xePE.Add(New XElement("AuslagerungGUID", XMLHelper.ToXMLString(PE.Auslagerung.GUID, "dd.MM.yyyy HH:mm:ss")))
                xePE.Add(New XElement("AuslagerungVorherGUID", XMLHelper.ToXMLString(PE.AuslagerungVorher.GUID, "dd.MM.yyyy HH:mm:ss")))
                xePE.Add(New XElement("EingelagertAm", XMLHelper.ToXMLString(PE.EingelagertAm, "dd.MM.yyyy HH:mm:ss")))
                xePE.Add(New XElement("GerätFM_Index", XMLHelper.ToXMLString(PE.Gerät.FM_Index, "dd.MM.yyyy HH:mm:ss")))
                xePE.Add(New XElement("MitarbNummer", XMLHelper.ToXMLString(PE.Mitarb.Nummer, "dd.MM.yyyy HH:mm:ss")))
                xePE.Add(New XElement("MitarbVorherNummer", XMLHelper.ToXMLString(PE.MitarbVorher.Nummer, "dd.MM.yyyy HH:mm:ss")))
                xePE.Add(New XElement("MitarbVorherAusgabeAn", XMLHelper.ToXMLString(PE.MitarbVorherAusgabeAn, "dd.MM.yyyy HH:mm:ss")))
                ' Builds the project key used to join with the Projekt section: R for repair
                ' projects, P otherwise, followed by the number. Example: Reparatur True with
                ' PrjNr 4711 gives R4711. An empty or missing PrjNr gives an empty string with no
                ' prefix.
                Dim strPrjRepNr As String = If(Not String.IsNullOrEmpty(PE.Projekt.PrjNr), If(PE.Projekt.Reparatur, "R", "P") & PE.Projekt.PrjNr, "")
                xePE.Add(New XElement("ProjektPrjRepNr", XMLHelper.ToXMLString(strPrjRepNr, "dd.MM.yyyy HH:mm:ss")))
                xeReport.Add(xePE)
            Next 'PE

            xeReport.Add(New XComment("--------------------------------------------"))
            xeReport.Add(New XComment("GeräteVerwaltung"))
            xeReport.Add(New XComment("--------------------------------------------"))
            ' One element per distinct record collected above, in the order first met across the
            ' entries.
            For Each GV As GeräteVerwaltung In lisGv
                Dim xeGV = New XElement("GeräteVerwaltung")
                xeGV.Add(New XElement("Alarm", XMLHelper.ToXMLString(GV.Alarm, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("Auftrag", XMLHelper.ToXMLString(GV.Auftrag, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("CheckIn", XMLHelper.ToXMLString(GV.CheckIn, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("CheckOut", XMLHelper.ToXMLString(GV.CheckOut, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("FM_Index", XMLHelper.ToXMLString(GV.FM_Index, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("GUID", XMLHelper.ToXMLString(GV.GUID, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("Notizen", XMLHelper.ToXMLString(GV.Notizen, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("Nummer", XMLHelper.ToXMLString(GV.Nummer, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("PrjNr", XMLHelper.ToXMLString(GV.PrjNr, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("Reparatur", XMLHelper.ToXMLString(GV.Reparatur, "dd.MM.yyyy HH:mm:ss")))
                xeGV.Add(New XElement("Sperre", XMLHelper.ToXMLString(GV.Sperre, "dd.MM.yyyy HH:mm:ss")))
                xeReport.Add(xeGV)
            Next 'GV

            xeReport.Add(New XComment("--------------------------------------------"))
            xeReport.Add(New XComment("Gerät"))
            xeReport.Add(New XComment("--------------------------------------------"))
            For Each G As Gerät In lisGeräte
                Dim xeG = New XElement("Gerät")
                xeG.Add(New XElement("Anschaffungsdatum", XMLHelper.ToXMLString(G.Anschaffungsdatum, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Ausgabe", XMLHelper.ToXMLString(G.Ausgabe, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Bezeichnung", XMLHelper.ToXMLString(G.Bezeichnung, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("BezugsQuelle", XMLHelper.ToXMLString(G.BezugsQuelle, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("BildPfad", XMLHelper.ToXMLString(G.BildPfad, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("BtnText", XMLHelper.ToXMLString(G.BtnText, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Defekt", XMLHelper.ToXMLString(G.Defekt, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("FM_Index", XMLHelper.ToXMLString(G.FM_Index, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("GarantieEnde", XMLHelper.ToXMLString(G.GarantieEnde, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("ImageInOut", XMLHelper.ToXMLString(G.ImageInOut, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("IsSelected", XMLHelper.ToXMLString(G.IsSelected, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Lager", XMLHelper.ToXMLString(G.Lager, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Mitarbeiter", XMLHelper.ToXMLString(G.Mitarbeiter, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Notizen", XMLHelper.ToXMLString(G.Notizen, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Nummer", XMLHelper.ToXMLString(G.Nummer, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("NummerBezeichnung", XMLHelper.ToXMLString(G.NummerBezeichnung, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("PrjNr", XMLHelper.ToXMLString(G.PrjNr, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("PrjNrSB", XMLHelper.ToXMLString(G.PrjNrSB, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("QRCode", XMLHelper.ToXMLString(G.QRCode, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Reparatur", XMLHelper.ToXMLString(G.Reparatur, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("SerienNr", XMLHelper.ToXMLString(G.SerienNr, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Suchbegriff", XMLHelper.ToXMLString(G.Suchbegriff, "dd.MM.yyyy HH:mm:ss")))
                xeG.Add(New XElement("Zubehör", XMLHelper.ToXMLString(G.Zubehör, "dd.MM.yyyy HH:mm:ss")))
                xeReport.Add(xeG)
            Next 'G

            xeReport.Add(New XComment("--------------------------------------------"))
            xeReport.Add(New XComment("Mitarbeiter"))
            xeReport.Add(New XComment("--------------------------------------------"))
            ' Employees are written in the order first met, covering both current and previous
            ' holders.
            For Each M As Mitarbeiter In lisMitarbeiter
                Dim xeM = New XElement("Mitarbeiter")
                xeM.Add(New XElement("Display", XMLHelper.ToXMLString(M.Display, "dd.MM.yyyy HH:mm:ss")))
                xeM.Add(New XElement("Index", XMLHelper.ToXMLString(M.Index, "dd.MM.yyyy HH:mm:ss")))
                xeM.Add(New XElement("Name1", XMLHelper.ToXMLString(M.Name1, "dd.MM.yyyy HH:mm:ss")))
                xeM.Add(New XElement("Nummer", XMLHelper.ToXMLString(M.Nummer, "dd.MM.yyyy HH:mm:ss")))
                xeReport.Add(xeM)
            Next 'M

            xeReport.Add(New XComment("--------------------------------------------"))
            xeReport.Add(New XComment("Projekt"))
            xeReport.Add(New XComment("--------------------------------------------"))
            For Each P As Projekt In lisProjekte
                Dim xeP = New XElement("Projekt")
                ' The key is built the same way as ProjektPrjRepNr in the entries, so the two
                ' sides of the join match.
                Dim strPrjRepNr As String = If(Not String.IsNullOrEmpty(P.PrjNr), If(P.Reparatur, "R", "P") & P.PrjNr, "")
                xeP.Add(New XElement("PrjRepNr", XMLHelper.ToXMLString(strPrjRepNr, "dd.MM.yyyy HH:mm:ss")))
                xeP.Add(New XElement("Display", XMLHelper.ToXMLString(P.Display, "dd.MM.yyyy HH:mm:ss")))
                xeP.Add(New XElement("Index", XMLHelper.ToXMLString(P.Index, "dd.MM.yyyy HH:mm:ss")))
                xeP.Add(New XElement("ListIndexProjekt", XMLHelper.ToXMLString(P.ListIndexProjekt, "dd.MM.yyyy HH:mm:ss")))
                xeP.Add(New XElement("PrjNr", XMLHelper.ToXMLString(P.PrjNr, "dd.MM.yyyy HH:mm:ss")))
                xeP.Add(New XElement("Reparatur", XMLHelper.ToXMLString(P.Reparatur, "dd.MM.yyyy HH:mm:ss")))
                xeP.Add(New XElement("Suchbegriff", XMLHelper.ToXMLString(P.Suchbegriff, "dd.MM.yyyy HH:mm:ss")))
                xeReport.Add(xeP)
            Next 'P

            ' XDocument.Save overwrites any existing file at the path and uses its own default
            ' formatting instead of the three-space indentation of the other writers.
            doc.Save(pstrXMLFile)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Loads device records from an XML file whose Geraet elements carry Bezeichnung, Notizen,
    ''' SerienNr, Bezugsquelle, Zubehoer, Bild, DemoID, GarantieEnde, Defekt and Anschaffungsdatum
    ''' children. It returns True with pDeviceList replaced by the new list, or False with
    ''' pstrXMLError set to the exception message. On success pstrXMLError is left unchanged.
    ''' </summary>
    Public Shared Function ReadXMLDemoData(pstrXMLFile As String, ByRef pDeviceList As List(Of Gerät), ByRef pstrXMLError As String) As Boolean

        Try

            ' XDocument.Load throws for a missing file or malformed XML; the Catch below turns
            ' that into a False result.
            Dim document As XDocument = XDocument.Load(pstrXMLFile)

            ' Descendants finds Geraet elements at any depth. A missing child makes Element return
            ' Nothing, so reading .Value throws and the whole load fails instead of skipping that
            ' device. Convert.ToDateTime parses with the current culture, and Convert.ToBoolean
            ' accepts only true or false text in any casing, so a value such as 1 also fails.
            ' ToList forces the query inside the Try, so those errors are caught here.
            pDeviceList = (From geraet In document.Descendants("Geraet")
                           Select New Gerät With {.Bezeichnung = geraet.Element("Bezeichnung").Value,
                                                  .Notizen = geraet.Element("Notizen").Value,
                                                  .SerienNr = geraet.Element("SerienNr").Value,
                                                  .BezugsQuelle = geraet.Element("Bezugsquelle").Value,
                                                  .Zubehör = geraet.Element("Zubehoer").Value,
                                                  .BildPfad = geraet.Element("Bild").Value,
                                                  .TomTomID = geraet.Element("DemoID").Value,
                                                  .GarantieEnde = Convert.ToDateTime(geraet.Element("GarantieEnde").Value),
                                                  .Defekt = Convert.ToBoolean(geraet.Element("Defekt").Value),
                                                  .Anschaffungsdatum = Convert.ToDateTime(geraet.Element("Anschaffungsdatum").Value)}).ToList()
            Return True

        Catch ex As Exception
            ' pDeviceList is assigned only after the query completes, so on failure it keeps
            ' whatever the caller passed in.
            pstrXMLError = ex.Message
            Return False

        End Try

    End Function

End Class

End Namespace
