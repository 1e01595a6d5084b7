' Builds the XML data files behind the printed reports and one PDF form. Each public Shared writer
' collects data from its parameters, from the global AppSettings and from ProjektData queries,
' then streams it through an XmlWriter into one file. The writers share a fixed order: delete the
' old file where they do so, set UTF-8 with three-space indentation, write a timestamp comment and
' a root element, usually a Variablen block of report-wide values, then flat record elements, and
' finally close the root, flush and close. Record kinds are linked only by repeated key values
' such as PrjNr, Nummer or KolonneNr, not by nesting. Writer errors are caught in each method and
' shown through CdMsgBox.ShowErr; ReadXMLDeviceList works the other way and reads devices from an
' XML file.
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.PrintEtc
Imports DataObjects
Imports PlanData
Imports SharedData

''' <summary>
''' Holds only Shared members and no fields of its own, so each writer is independent and can be
''' called on its own. The writers share state only through the globals they read, mainly
''' AppSettings.Lohnarten, Mitarbeiter, Projekte, ProjektListStandard, SelectedDate and
''' BauleiterNummer.
''' </summary>
Public Class XML

    ''' <summary>
    ''' Derives a display date from a photo path by taking the eight characters that follow the last
    ''' "\Bilder\" segment. The result is either a date formatted dd.MM.yyyy or an empty string,
    ''' never an exception, because every failure path ends in String.Empty. WriteXMLFile_BildDoku
    ''' uses it to fill each image's RecordDate.
    ''' </summary>
    Private Shared Function ExtractAufnahmeDatum(pstrImgSource As String) As String
        Try
            Dim strSuchVon = "\Bilder\"
            ' LastIndexOf gives the last "\Bilder\" occurrence, so nested folders of that name
            ' resolve to the innermost one. If the segment is missing, LastIndexOf returns -1 and
            ' the start index becomes 7 (-1 + 8), so the text from position 7 of the path is used.
            ' If fewer than eight characters follow, the second Substring throws and the Catch
            ' returns empty. Example: for "X:\Bilder\15.04.23_a.jpg" the eight characters taken
            ' are "15.04.23".
            Dim strDate = pstrImgSource.Substring(pstrImgSource.LastIndexOf(strSuchVon) + strSuchVon.Length).Substring(0, 8)
            Dim datAufnahmeDatum As DateTime
            ' TryParse uses the current culture, so whether the eight characters count as a date
            ' depends on the machine's regional settings. Text that does not parse gives an empty
            ' RecordDate instead of an error.
            If DateTime.TryParse(strDate, datAufnahmeDatum) Then
                Return datAufnahmeDatum.ToString("dd.MM.yyyy")
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            ' Any exception, including the Substring range error for short paths and a Nothing
            ' path, becomes an empty date. That keeps one bad file name from stopping the whole
            ' image report.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Adds up the hours of a planned employee position over its StdLohnart entries. Only positive
    ''' hours count, and only for wage types that exist in AppSettings.Lohnarten and are not marked
    ''' StundenNichtRechnen. Example: entries of 4.0 h (counted type), 2.0 h (StundenNichtRechnen)
    ''' and 1.5 h (type not in the list) give 4.0. WriteXMLFile_Bautagebuch uses the sum for the
    ''' MitarbStunden fields.
    ''' </summary>
    Private Shared Function GetStundenRechnen(pPrjPos As DataObjectProjektPosition) As Double
        Dim dblGesamtZeit As Double = 0D
        For Each arn In pPrjPos.StdLohnart
            If arn.Stunden > 0 Then
                ' Matches on RecordNr against the global wage-type list; FirstOrDefault yields
                ' Nothing when the number is unknown, and the next line then skips the entry
                ' instead of failing.
                Dim lhn = AppSettings.Lohnarten.FirstOrDefault(Function(lh) lh.RecordNr = arn.RecordNr)
                ' The IsNothing check must come first: AndAlso short-circuits, so
                ' StundenNichtRechnen is never read on a missing wage type.
                If Not IsNothing(lhn) AndAlso Not lhn.StundenNichtRechnen Then dblGesamtZeit += arn.Stunden
            End If
        Next
        Return dblGesamtZeit
    End Function

    ''' <summary>
    ''' Loads every "Geraet" element at any depth of the given file into pDeviceList, reading the
    ''' child elements ID, Name and Bez as strings. Returns True on success. On any failure, such as
    ''' a missing file, malformed XML or a Geraet without one of the three children, it returns
    ''' False and pDeviceList keeps what the caller passed in, because the assignment happens only
    ''' after the whole query has run.
    ''' </summary>
    Public Shared Function ReadXMLDeviceList(pstrXMLFile As String, ByRef pDeviceList As List(Of DataObjects.DataObjectDevice)) As Boolean
        Try
            Dim xdoc As XDocument = XDocument.Load(pstrXMLFile)
            ' ToList forces the query at once, so a missing child element (Element returns
            ' Nothing, and .Value on it throws) is raised inside the Try. The ByRef list is
            ' replaced by a new list, not filled in place.
            pDeviceList = (From device In xdoc.Descendants("Geraet") Select New DataObjects.DataObjectDevice With {.ID = device.Element("ID").Value, .Name = device.Element("Name").Value, .Bez = device.Element("Bez").Value}).ToList
            Return True
        Catch ex As Exception
            ' Failures are reported only through the return value; no message is shown here,
            ' unlike in the writer methods.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes a small file for the yearly absence overview that carries only the path of a
    ''' screenshot image and a heading, under the root Fehlzeitenuebersicht. The caller makes the
    ''' screenshot beforehand; this method only records where it is.
    ''' </summary>
    Public Shared Sub WriteXMLFile_AbwesenheitJahresübersicht(pstrXMLFile As String, pstrImageFile As String, pstrÜberschrift As String)

        Try

            ' Removing the old file first means a failed write leaves no stale file from an
            ' earlier run. XmlWriter.Create would overwrite an existing file anyway.
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            ' The same three settings are used by every writer in this class: indented output with
            ' three spaces and UTF-8. Output readers that compare the files should expect this
            ' layout.
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    ' XML mit Version und Encoding deklarieren
                    .WriteStartDocument()
                    ' The XML comment stamps creation time in dd.MM.yyyy, HH:mm, so two runs with
                    ' the same data still give files that differ in this line.
                    .WriteComment("Datenaufbereitung Abwesenheitssjahresübericht aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    ' Unlike the other report writers, this root has no Variablen block; Image and
                    ' Ueberschrift sit directly under it.
                    .WriteStartElement("Fehlzeitenuebersicht")

                    ' Screenshot
                    .WriteStartElement("Image")
                    .WriteString(pstrImageFile)
                    .WriteEndElement()

                    '{Überschrift}
                    .WriteStartElement("Ueberschrift")
                    .WriteString(pstrÜberschrift)
                    .WriteEndElement()

                    ' Closes the root element. Each WriteStartElement in these writers must be
                    ' matched by one WriteEndElement, or the output stays unbalanced.
                    .WriteEndElement()

                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

        Catch ex As Exception
            ' Exceptions are shown to the user and not rethrown, so the caller cannot tell from
            ' the call whether the file was written.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the day work-assignment report for pdatStichtag. It first writes report variables,
    ''' then one Projekt element per distinct standard-project name and per regular project, and
    ''' collects each project's employees and vehicles/machines into two lists. Those lists are
    ''' written after all projects as Fahrzeug and Mitarbeiter elements, each tagged with the PrjNr
    ''' text of its Projekt element. pbolBauleiter decides whether the project list is restricted by
    ''' the global BauleiterNummer.
    ''' </summary>
    Public Shared Sub WriteXMLFile_ArbeitseinteilungTag(pstrXMLFile As String, pdatStichtag As DateTime, pstrTagesNotizen As String, pstrStdPrjInfotext As String, pbolBauleiter As Boolean, pintAnzSpalten As Integer, pbolBemerkSpalten As Boolean)

        Try

            ' lisMA gathers employee positions and lisVF gathers both vehicles and machines. Both
            ' are filled while Projekt elements are written and only emitted afterwards, so the
            ' file groups all Projekt elements first, then all Fahrzeug, then all Mitarbeiter.
            Dim lisMA As New List(Of DataObjectProjektPosition)
            Dim lisVF As New List(Of DataObjectProjektPosition)

            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Arbeitseinteilung (ausgewähltes Datum) aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("AnzSpalten")
                    ' XmlConvert gives culture-independent text: integers without grouping and
                    ' booleans as lowercase "true"/"false". The Kolonnen writer below writes
                    ' "True"/"False" instead, so readers of the two files must not assume one
                    ' casing.
                    .WriteString(XmlConvert.ToString(pintAnzSpalten))
                    .WriteEndElement()
                    .WriteStartElement("MitBemerkSpalten")
                    .WriteString(XmlConvert.ToString(pbolBemerkSpalten))
                    .WriteEndElement()
                    .WriteStartElement("Datum")
                    ' Dates here are plain dd.MM.yyyy strings, not XML date format, so a reader
                    ' must parse them with that exact pattern.
                    .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                    .WriteEndElement()
                    .WriteStartElement("TagesNotizen")
                    .WriteString(pstrTagesNotizen)
                    .WriteEndElement()
                    .WriteStartElement("StdPrjInfotext")
                    .WriteString(pstrStdPrjInfotext)
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    ' Optionale Filterung nach Bauleiter ...
                    Dim lisPrj As List(Of DataObjectProjekt)
                    ' Project selection depends on the global BauleiterNummer. When it is set, a
                    ' fresh query via GetDataProjekteTagesplanung is made; when it is empty, the
                    ' already loaded AppSettings.Projekte is used and pbolBauleiter has no effect.
                    If Not String.IsNullOrEmpty(AppSettings.BauleiterNummer) Then
                        Dim strBauleiter = AppSettings.BauleiterNummer
                        ' GetDataProjekteTagesplanung reads the filter from the global setting,
                        ' not from a parameter. Clearing it for the call is how the unfiltered
                        ' list is obtained when pbolBauleiter is False.
                        If Not pbolBauleiter Then AppSettings.BauleiterNummer = String.Empty
                        lisPrj = ProjektData.GetDataProjekteTagesplanung(Nothing, False, False)
                        ' Restores the global filter right after the query so other screens keep
                        ' their Bauleiter restriction. The order matters: the restore must follow
                        ' the query call.
                        AppSettings.BauleiterNummer = strBauleiter
                    Else
                        ' Without a Bauleiter number the in-memory project list is used as is,
                        ' with no new database query.
                        lisPrj = AppSettings.Projekte
                    End If

                    ' Standardprojekte
                    Dim lisStdPrjBez As New List(Of String)
                    ' This first pass handles only the project whose PrjNr is "99999999"; every
                    ' other project is handled by the second pass below. Its positions are grouped
                    ' by their StdPrjBezeichnung instead of a project number.
                    For Each prj In lisPrj
                        If prj.PrjNr = "99999999" Then
                            For Each Item In prj.ItemsSource
                                Dim strStdPrjBezeichnung = Item.StdPrjBezeichnung
                                ' IndexOf on the list keeps one Projekt element per distinct name,
                                ' so several positions with the same standard-project name share
                                ' one element. The search is linear, which grows quadratically
                                ' with many positions.
                                If lisStdPrjBez.IndexOf(strStdPrjBezeichnung) < 0 Then
                                    lisStdPrjBez.Add(strStdPrjBezeichnung)
                                    ' Standard projects get the same child elements as regular
                                    ' projects, with StdPrj set to true and empty Suchbegriff,
                                    ' Notizen, Infotext and PrjStart. Keeping the element shape
                                    ' the same lets a report treat both kinds alike.
                                    .WriteStartElement("Projekt")
                                    .WriteStartElement("PrjNr")
                                    .WriteString(strStdPrjBezeichnung)
                                    .WriteEndElement()
                                    .WriteStartElement("StdPrj")
                                    .WriteString(XmlConvert.ToString(True))
                                    .WriteEndElement()
                                    .WriteStartElement("Suchbegriff")
                                    .WriteString(String.Empty)
                                    .WriteEndElement()
                                    .WriteStartElement("Notizen")
                                    .WriteString(String.Empty)
                                    .WriteEndElement()
                                    .WriteStartElement("Infotext")
                                    .WriteString(String.Empty)
                                    .WriteEndElement()
                                    .WriteStartElement("PrjStart")
                                    .WriteString(String.Empty)
                                    .WriteEndElement()
                                    .WriteEndElement()
                                End If
                                ' Every position is collected, whether or not its name was new.
                                ' The standard-project name becomes the PrjNr key that links the
                                ' later Fahrzeug and Mitarbeiter rows to this Projekt element.
                                If Item.Typ = Settings.PositionTyp.Mitarbeiter Then
                                    ' BL and TL are not set here, so standard-project employees
                                    ' are written with the default values of those properties.
                                    lisMA.Add(New DataObjectProjektPosition With {.PrjNr = strStdPrjBezeichnung, .Name = Item.Name, .Nummer = Item.Nummer, .VM = Item.VM, .NM = Item.NM})
                                ElseIf Item.Typ = Settings.PositionTyp.Fahrzeug Then
                                    ' Vehicles and machines go into the same list and both end up
                                    ' as Fahrzeug elements; the type difference is not kept in the
                                    ' output.
                                    lisVF.Add(New DataObjectProjektPosition With {.PrjNr = strStdPrjBezeichnung, .Name = Item.Name, .VM = Item.VM, .NM = Item.NM})
                                ElseIf Item.Typ = Settings.PositionTyp.Maschine Then
                                    lisVF.Add(New DataObjectProjektPosition With {.PrjNr = strStdPrjBezeichnung, .Name = Item.Name, .VM = Item.VM, .NM = Item.NM})
                                End If
                            Next
                        End If
                    Next

                    ' Second pass over the same list for every regular project, so all
                    ' standard-project elements come before the regular ones in the file.
                    For Each prj In lisPrj
                        If prj.PrjNr <> "99999999" Then
                            ' The key is prefixed R for repair projects and P otherwise: PrjNr
                            ' "1234" becomes "R1234" or "P1234". The same prefixed string is given
                            ' to every position of the project so the rows match this Projekt
                            ' element.
                            Dim strPrjNr = If(prj.Reparatur, "R", "P") & prj.PrjNr
                            .WriteStartElement("Projekt")
                            .WriteStartElement("PrjNr")
                            .WriteString(strPrjNr)
                            .WriteEndElement()

                            .WriteStartElement("StdPrj")
                            .WriteString(XmlConvert.ToString(False))
                            .WriteEndElement()

                            .WriteStartElement("Suchbegriff")
                            .WriteString(prj.Suchbegriff)
                            .WriteEndElement()

                            Dim strTagesPlanInfotext As String = ""
                            Dim strTagesplanNotizen As String = ""

                            ' Day-specific notes and info text are queried per project for the
                            ' chosen date; only the first returned row is used, and with no row
                            ' both stay empty.
                            Dim dsZusatzInfo = ProjektData.GetDataProjektePlanZusatzInfo(pdatStichtag, prj.PrjNr)
                            If dsZusatzInfo.Tables(0).Rows.Count > 0 Then
                                ' DataAccess.CStr is used on the row values to turn database
                                ' values into strings.
                                strTagesplanNotizen = DataAccess.CStr(dsZusatzInfo.Tables(0).Rows(0).Item("Notizen"))
                                strTagesPlanInfotext = DataAccess.CStr(dsZusatzInfo.Tables(0).Rows(0).Item("ZusatzInfoboard"))
                            End If

                            .WriteStartElement("Notizen")
                            .WriteString(strTagesplanNotizen)
                            .WriteEndElement()

                            .WriteStartElement("Infotext")
                            .WriteString(strTagesPlanInfotext)
                            .WriteEndElement()


                            .WriteStartElement("PrjStart")
                            ' A start time of exactly midnight is written as empty: 07:30 becomes
                            ' "07:30" and 00:00 becomes "". If PrjStart has no value, the
                            ' null-conditional gives Nothing, which does not equal "00:00", so
                            ' Nothing is passed to WriteString.
                            .WriteString(If(prj.PrjStart?.ToString("HH:mm") = "00:00", String.Empty, prj.PrjStart?.ToString("HH:mm")))
                            .WriteEndElement()


                            .WriteEndElement()

                            ' Positionen des Projekts auf Mitarbeiter und Fahrzeuge aufteilen
                            For Each itm In prj.ItemsSource
                                ' Positions whose own PrjNr is "99999999" are left out here, so
                                ' they are not listed under a regular project.
                                If itm.PrjNr <> "99999999" Then
                                    If itm.Typ = Settings.PositionTyp.Mitarbeiter Then
                                        Dim strname = itm.Name
                                        ' Only regular-project employees carry the BL and TL flags
                                        ' into the output; the Nummer is kept for both kinds of
                                        ' employee.
                                        lisMA.Add(New DataObjectProjektPosition With {.PrjNr = strPrjNr, .Name = strname, .Nummer = itm.Nummer, .VM = itm.VM, .NM = itm.NM, .BL = itm.BL, .TL = itm.TL})
                                    ElseIf itm.Typ = Settings.PositionTyp.Fahrzeug Then
                                        lisVF.Add(New DataObjectProjektPosition With {.PrjNr = strPrjNr, .Name = itm.Name, .VM = itm.VM, .NM = itm.NM})
                                    ElseIf itm.Typ = Settings.PositionTyp.Maschine Then
                                        lisVF.Add(New DataObjectProjektPosition With {.PrjNr = strPrjNr, .Name = itm.Name, .VM = itm.VM, .NM = itm.NM})
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' Vehicles and machines are written in the order they were collected:
                    ' standard-project ones first, then regular-project ones in project order.
                    For Each fzg In lisVF
                        .WriteStartElement("Fahrzeug")
                        .WriteStartElement("PrjNr")
                        .WriteString(fzg.PrjNr)
                        .WriteEndElement()
                        .WriteStartElement("FahrzeugBezeichnung")
                        .WriteString(fzg.Name)
                        .WriteEndElement()
                        ' The time-of-day code is V for only VM, N for only NM, and empty for both
                        ' or neither. Example: VM = True, NM = False gives "V"; both True gives ""
                        ' (whole day).
                        Dim strDauer = If(fzg.VM And Not fzg.NM, "V", If(fzg.NM And Not fzg.VM, "N", ""))
                        .WriteStartElement("Dauer")
                        .WriteString(strDauer)
                        .WriteEndElement()
                        .WriteEndElement()
                    Next
                    ' Employee rows mirror the vehicle rows and add Nummer, BL and TL; the PrjNr
                    ' value is the join key back to the Projekt elements.
                    For Each mta In lisMA
                        .WriteStartElement("Mitarbeiter")
                        .WriteStartElement("PrjNr")
                        .WriteString(mta.PrjNr)
                        .WriteEndElement()
                        .WriteStartElement("Name")
                        .WriteString(mta.Name)
                        .WriteEndElement()
                        .WriteStartElement("Nummer")
                        .WriteString(mta.Nummer)
                        .WriteEndElement()
                        Dim strDauer = If(mta.VM And Not mta.NM, "V", If(mta.NM And Not mta.VM, "N", ""))
                        .WriteStartElement("Dauer")
                        .WriteString(strDauer)
                        .WriteEndElement()
                        .WriteStartElement("BL")
                        ' BL and TL are booleans written through XmlConvert, so they appear as
                        ' "true"/"false".
                        .WriteString(XmlConvert.ToString(mta.BL))
                        .WriteEndElement()
                        .WriteStartElement("TL")
                        .WriteString(XmlConvert.ToString(mta.TL))
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

        Catch ex As Exception
            ' Errors are shown and swallowed; the caller gets no return value to tell success from
            ' failure.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the weekly work-assignment report starting at pdatStichtag. Standard-project and
    ''' regular-project rows are fetched first; if both are empty, pbolDataExist is set to False and
    ''' the method returns before touching the file, so a file from an earlier run stays in place.
    ''' Otherwise each row becomes a ProjektRessourcen element holding six day fields, Monday to
    ''' Saturday, each a pipe-separated resource list.
    ''' </summary>
    Public Shared Sub WriteXMLFile_ArbeitseinteilungWoche(pstrXMLFile As String, pdatStichtag As DateTime, ByRef pbolDataExist As Boolean, pbolFilterBauleiter As Boolean, pintArbeitstage As Integer)

        Try

            ' Both queries run before any file work, so the empty check below can skip the write
            ' entirely.
            Dim lisReportStdProj = ProjektData.GetDataReportArbeitseinteilungWocheStdprojekte(pdatStichtag)
            Dim lisReport = ProjektData.GetDataReportArbeitseinteilungWocheProjekte(pdatStichtag, pbolFilterBauleiter)

            ' And evaluates both sides here, which is harmless since both are plain Count
            ' comparisons. Data from either list alone is enough to write the report.
            If lisReportStdProj.Count = 0 And lisReport.Count = 0 Then
                pbolDataExist = False
                Return
            Else
                ' pbolDataExist is ByRef, so the caller reads it after the call to decide whether
                ' to show the report.
                pbolDataExist = True
            End If

            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then File.Delete(pstrXMLFile)

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings() With {.Indent = True, .IndentChars = "   ", .Encoding = Encoding.UTF8}

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    ' Only the comment text and the element layout differ from the day report;
                    ' writer settings and close order are the same.
                    .WriteComment("Datenaufbereitung Arbeitseinteilung (Woche) aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("Datum_von")
                    .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                    .WriteEndElement()
                    .WriteStartElement("AnzWochenTage")
                    ' AnzWochenTage passes pintArbeitstage through unchanged, so the report
                    ' decides how many day columns to show; all six day elements are written
                    ' regardless.
                    .WriteString(pintArbeitstage.ToString)
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    ' Standardprojekte
                    For Each prj In lisReportStdProj
                        ' Standard-project rows come first and use the same element shape as
                        ' regular projects, so the report can list them in one table.
                        .WriteStartElement("ProjektRessourcen")
                        .WriteStartElement("ProjektName")
                        .WriteString(prj.Name)
                        .WriteEndElement()
                        .WriteStartElement("ProjektSuchbegriff")
                        ' Standard projects have no search term, so an empty element keeps the
                        ' shape the same as for regular projects.
                        .WriteString(String.Empty)
                        .WriteEndElement()
                        .WriteStartElement("RessourcenMo")
                        ' Each resource is written as its own text chunk followed by "|", so the
                        ' element value ends with a separator: resources A and B give "A|B|", and
                        ' none give an empty element.
                        For Each mta In prj.ResourcenMo
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenDi")
                        For Each mta In prj.ResourcenDi
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenMi")
                        For Each mta In prj.ResourcenMi
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenDo")
                        For Each mta In prj.ResourcenDo
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenFr")
                        For Each mta In prj.ResourcenFr
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenSa")
                        For Each mta In prj.ResourcenSa
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    ' Regular projects follow the standard ones; this block matches the one above
                    ' except that ProjektSuchbegriff is filled from the project.
                    For Each prj In lisReport
                        .WriteStartElement("ProjektRessourcen")
                        .WriteStartElement("ProjektName")
                        .WriteString(prj.Name)
                        .WriteEndElement()
                        .WriteStartElement("ProjektSuchbegriff")
                        ' The only field where the two loops differ.
                        .WriteString(prj.Suchbegriff)
                        .WriteEndElement()
                        .WriteStartElement("RessourcenMo")
                        For Each mta In prj.ResourcenMo
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenDi")
                        For Each mta In prj.ResourcenDi
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenMi")
                        For Each mta In prj.ResourcenMi
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenDo")
                        For Each mta In prj.ResourcenDo
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenFr")
                        For Each mta In prj.ResourcenFr
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteStartElement("RessourcenSa")
                        For Each mta In prj.ResourcenSa
                            .WriteString(mta & "|")
                        Next
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    ' Closes the Report root opened before the Variablen block.
                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

        Catch ex As Exception
            ' Errors are shown and not rethrown; pbolDataExist may already be True at that point
            ' even though the file was not completed.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the daily site log form for one project on AppSettings.SelectedDate. The output is a
    ''' PdfFileContent root with one FormFieldContent element per form field, each a Name/Value
    ''' pair; employee name fields also carry the full employee list as ListOption entries. Work and
    ''' break times come from a kommt/geht query, activity lines come from pBautagebuchTätigkeiten
    ''' plus optional work notes and project notes, and hours per employee come from
    ''' GetStundenRechnen. Form field names are numbered from 1, such as PosNr1 and MitarbName1.
    ''' </summary>
    Public Shared Sub WriteXMLFile_Bautagebuch(pProjekt As DataObjectProjekt, pstrBeginn As String, pstrEnde As String,
                                               pstrXMLFile As String, pBautagebuchTätigkeiten As List(Of DataObjectBautagebuchTätigkeit),
                                               pstrKundeStrasse As String, pstrKundePLZOrt As String, pstrBaustelleAdresse As String,
                                               pstrFirmenname As String, pbolProjektnotizenAnzeigen As Boolean, pbolArbeitsnotizenAnzeigen As Boolean)
        Try

            Dim strBauleiter = String.Empty
            ' The site manager is the first position with BL set; with none, the Bauleiter field
            ' stays empty.
            Dim StdPoS = pProjekt.ItemsSource.Find(Function(fc) fc.BL)
            If Not IsNothing(StdPoS) Then
                strBauleiter = StdPoS.Name
            End If

            Dim strNummer = pProjekt.PrjNr
            ' The search term is appended in brackets when present: PrjNr "1234" with Suchbegriff
            ' "Neubau" gives "1234 (Neubau)". No R/P prefix is added in this form, unlike the
            ' other reports.
            If Not String.IsNullOrEmpty(pProjekt.Suchbegriff) Then strNummer &= " (" & pProjekt.Suchbegriff & ")"

            Dim strKunde = String.Empty
            If Not String.IsNullOrEmpty(pProjekt.Kunde) Then strKunde = pProjekt.Kunde

            Dim strFahrzeuge = String.Empty
            ' Each vehicle name is followed by CRLF, so the field text ends with a line break;
            ' with no vehicles the field stays empty.
            Dim fzgs = pProjekt.ItemsSource.FindAll(Function(fc) fc.Typ = Settings.PositionTyp.Fahrzeug)
            If fzgs.Count > 0 Then
                For Each fzg In fzgs
                    strFahrzeuge &= fzg.Name & vbCrLf
                Next
            End If

            Dim strGeräte = String.Empty
            ' The fzgs variable is reused for machines; the vehicle list is no longer needed once
            ' strFahrzeuge is built.
            fzgs = pProjekt.ItemsSource.FindAll(Function(fc) fc.Typ = Settings.PositionTyp.Maschine)
            If fzgs.Count > 0 Then
                For Each fzg In fzgs
                    strGeräte &= fzg.Name & vbCrLf
                Next
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung für das Bautagebuch (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    ' The root and the FormFieldContent/Name/Value layout differ from the Report
                    ' layout of the other writers because this file feeds a PDF form by field
                    ' name. Field names here must match the form's field names.
                    .WriteStartElement("PdfFileContent")

                    ' Laufende Nummer
                    .WriteStartElement("FormFieldContent")
                    ' Every form field repeats this three-step pattern: open FormFieldContent,
                    ' write Name, write Value, close both.
                    .WriteStartElement("Name")
                    .WriteString("LfdNr")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    ' The running number is always this fixed line of underscores, left to be
                    ' filled in by hand.
                    .WriteString("________")
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Datum {Datum}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Datum")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    ' The date comes from the global SelectedDate, not from a parameter, so the
                    ' caller must set it to the log's day before calling.
                    .WriteString(AppSettings.SelectedDate.ToString("dd.MM.yyyy"))
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Projektnummer {PrjNr}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("PrjNr")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strNummer)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Bauleiter {Bauleiter}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Bauleiter")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strBauleiter)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Auftraggebername-1 {AuftraggeberName}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("AuftraggeberName")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strKunde)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Auftraggeberstraße {AuftraggeberStrasse}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("AuftraggeberStrasse")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(pstrKundeStrasse)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' PLZ Auftraggeberort {AuftraggeberOrt}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("AuftraggeberOrt")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(pstrKundePLZOrt)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Baustellenadresse {BaustelleAdresse}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("BaustelleAdresse")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(pstrBaustelleAdresse)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Arbeitszeit-Liste {Arbeitszeiten}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    ' The Arbeitszeiten field is opened here but its Value is written only after
                    ' the times are collected below; the element stays open during the query and
                    ' list building.
                    .WriteString("Arbeitszeiten")
                    .WriteEndElement()

                    ' Arbeitszeiten und kommt/geht ...
                    Dim dsKommtGeht = ProjektData.GetDataMitarbeiterKommtGehtPausenZeiten(pProjekt.PrjNr, pProjekt.Reparatur, AppSettings.SelectedDate)
                    Dim lisArbzeit As New List(Of String)
                    Dim lisPausen As New List(Of String)

                    For Each rwData As DataRow In dsKommtGeht.Tables(0).Rows
                        ' Each row's wage type decides whether its interval is a break or work
                        ' time; rows whose wage type is not in AppSettings.Lohnarten are ignored
                        ' in both lists.
                        Dim ar_Nr = DataAccess.CInt(rwData("LohnartRecNr_1"))
                        Dim LhnArt = AppSettings.Lohnarten.FirstOrDefault(Function(lh) lh.RecordNr = ar_Nr)

                        If Not IsNothing(LhnArt) Then
                            ' LohnartTyp 2 sends the interval to the break list; every other type
                            ' counts as work time.
                            If LhnArt.LohnartTyp = 2 Then
                                Dim strSubstring = CDate(rwData("ZeitKommt")).ToString("HH:mm") & "-" & CDate(rwData("ZeitGeht")).ToString("HH:mm")
                                ' Intervals are stored as "HH:mm-HH:mm" and duplicates are
                                ' dropped, so two employees with the same 12:00-12:30 break yield
                                ' one entry.
                                If lisPausen.IndexOf(strSubstring) < 0 Then lisPausen.Add(strSubstring)
                            Else
                                Dim strSubstring = CDate(rwData("ZeitKommt")).ToString("HH:mm") & "-" & CDate(rwData("ZeitGeht")).ToString("HH:mm")
                                If lisArbzeit.IndexOf(strSubstring) < 0 Then lisArbzeit.Add(strSubstring)
                            End If
                        End If
                    Next
                    Dim strArbeitszeiten = String.Empty
                    ' Plain string sorting orders the intervals by start time because both times
                    ' are zero-padded: "07:00-12:00" sorts before "12:30-16:00".
                    lisArbzeit.Sort()
                    For Each item In lisArbzeit
                        ' Rows with both times at midnight are skipped. Each kept entry ends with
                        ' CRLF, e.g. "07:00-12:00" and "12:30-16:00" give two lines with a
                        ' trailing line break.
                        If item <> "00:00-00:00" Then strArbeitszeiten &= item & vbCrLf
                    Next

                    Dim strPausen = String.Empty
                    lisPausen.Sort()
                    For Each item In lisPausen
                        If item <> "00:00-00:00" Then strPausen &= item & vbCrLf
                    Next

                    ' Completes the Arbeitszeiten field opened before the query.
                    .WriteStartElement("Value")
                    .WriteString(strArbeitszeiten)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Pausen")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strPausen)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Beginn")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(pstrBeginn)
                    .WriteEndElement()
                    .WriteEndElement()

                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Ende")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(pstrEnde)
                    .WriteEndElement()
                    .WriteEndElement()

                    Dim strPausieren1Von = String.Empty
                    Dim strPausieren1Bis = String.Empty
                    ' The first sorted break fills Pause1Von/Pause1Bis. The length check makes
                    ' sure the two fixed Substring calls, positions 0 and 6 with five characters
                    ' each, stay in range.
                    If lisPausen.Count > 0 AndAlso lisPausen(0).Length >= 11 Then
                        strPausieren1Von = lisPausen(0).Substring(0, 5)
                        ' For "12:00-12:30", Substring(0, 5) gives "12:00" and Substring(6, 5)
                        ' gives "12:30"; position 5 is the dash.
                        strPausieren1Bis = lisPausen(0).Substring(6, 5)
                    End If

                    ' Pause 1 von {Pause1Von}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Pause1Von")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strPausieren1Von)
                    .WriteEndElement()
                    .WriteEndElement()
                    ' Pause 1 bis {Pause1Bis}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Pause1Bis")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strPausieren1Bis)
                    .WriteEndElement()
                    .WriteEndElement()

                    Dim strPausieren2Von = String.Empty
                    Dim strPausieren2Bis = String.Empty
                    ' The second sorted break, if any, fills the Pause2 fields; later breaks are
                    ' only listed in the Pausen text field.
                    If lisPausen.Count > 1 AndAlso lisPausen(1).Length >= 11 Then
                        strPausieren2Von = lisPausen(1).Substring(0, 5)
                        strPausieren2Bis = lisPausen(1).Substring(6, 5)
                    End If

                    ' Pause 2 von {Pause2Von}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Pause2Von")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strPausieren2Von)
                    .WriteEndElement()
                    .WriteEndElement()
                    ' Pause 2 bis {Pause2Bis}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Pause2Bis")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strPausieren2Bis)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Fahrzeuge {Fahrzeuge}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Fahrzeuge")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strFahrzeuge)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Geräte {Geräte}
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    ' The form field name is spelled "Geraete" without the umlaut, so it must stay
                    ' like this to match the form.
                    .WriteString("Geraete")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    .WriteString(strGeräte)
                    .WriteEndElement()
                    .WriteEndElement()


                    ' Tätigkeitsbeschreibungen bzw- Anmerkungen ...
                    '-----------------------------------------------
                    Dim Bautagebuch As New With {.PosDetails = New List(Of Dictionary(Of String, Object))}

                    ' Each activity gives a dictionary with text, duration and position number;
                    ' the anonymous Bautagebuch object only holds this list so that activities and
                    ' notes can be handled as one sequence.
                    For Each Tätigkeit In pBautagebuchTätigkeiten
                        Dim PosDict As New Dictionary(Of String, Object)
                        PosDict.Add("PosAngaben", Tätigkeit.Beschreibung)
                        PosDict.Add("PosStunden", Tätigkeit.Dauer)
                        PosDict.Add("PosNr", Tätigkeit.PosNr)
                        Bautagebuch.PosDetails.Add(PosDict)
                    Next

                    ' Arbeitsnotizen werden ohne Positionsnummer "draufgepappt"
                    '------------------------------------------------------------
                    If pbolArbeitsnotizenAnzeigen Then
                        ' Work notes are added after the activities with only a PosAngaben key;
                        ' the numbering loop below then gives them generated position numbers.
                        Dim lisAN = ProjektData.GetDataPlanArbeitsnotizen(AppSettings.SelectedDate, pProjekt.Reparatur, pProjekt.PrjNr)
                        lisAN.ForEach(Sub(strNotiz)
                                          Bautagebuch.PosDetails.Add(New Dictionary(Of String, Object) From {{"PosAngaben", strNotiz}})
                                      End Sub)
                    End If

                    ' The day's extra info for this project supplies both the project notes and
                    ' the weather; without a row, neither is written.
                    Dim dsZusatzInfo = ProjektData.GetDataProjektePlanZusatzInfo(AppSettings.SelectedDate, pProjekt.PrjNr)

                    If dsZusatzInfo.Tables(0).Rows.Count > 0 Then
                        ' Project notes are added only when the caller asks for them and the
                        ' Notizen column is not DBNull.
                        If pbolProjektnotizenAnzeigen AndAlso Not IsDBNull(dsZusatzInfo.Tables(0).Rows(0).Item("Notizen")) Then

                            ' All line-break kinds are turned into CR before the split, so "a",
                            ' CRLF, "b", LF, "c" yields three entries; blank lines also become
                            ' empty entries.
                            Dim strRows = DataAccess.CStr(dsZusatzInfo.Tables(0).Rows(0).Item("Notizen")).Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr).ToList
                            strRows.ForEach(Sub(strNotiz)
                                                Bautagebuch.PosDetails.Add(New Dictionary(Of String, Object) From {{"PosAngaben", strNotiz}})
                                            End Sub)

                        End If

                        ' The Wetter field is written only when a value exists; otherwise the form
                        ' field is left out of the file, not written empty.
                        If Not IsDBNull(dsZusatzInfo.Tables(0).Rows(0).Item("Wetter")) Then

                            ' Wetterbericht {Wetter}
                            .WriteStartElement("FormFieldContent")
                            .WriteStartElement("Name")
                            .WriteString("Wetter")
                            .WriteEndElement()
                            .WriteStartElement("Value")
                            .WriteString(DataAccess.CStr(dsZusatzInfo.Tables(0).Rows(0).Item("Wetter")))
                            .WriteEndElement()
                            .WriteEndElement()
                        End If

                    End If

                    ' Detailpositionen, auch die von Arbeitsnotizen und Projektnotizen zusammenfassen
                    '----------------------------------------------------------------------------------
                    Dim varPosNr As Object = Nothing
                    ' strPosNr is reused for the position number and, further down, for the hours
                    ' text; varPosNr is only the out target of TryGetValue.
                    Dim strPosNr = ""
                    Dim intRowCount = 0
                    Dim intKompPosNr = 0
                    ' intRowCount numbers the form rows from 1 and drives the field names, while
                    ' intKompPosNr numbers only rows without their own position number.
                    For Each BautagebuchEntry In Bautagebuch.PosDetails

                        intRowCount += 1
                        strPosNr = ""
                        ' Only activity entries have a PosNr key; notes fall through to the
                        ' generated number.
                        If BautagebuchEntry.TryGetValue("PosNr", varPosNr) Then strPosNr = CStr(BautagebuchEntry("PosNr"))
                        ' Empty or missing numbers get the next generated number. Example: entries
                        ' with PosNr "3", then two notes, give PosNr1 = "3", PosNr2 = "1", PosNr3
                        ' = "2".
                        If String.IsNullOrEmpty(strPosNr) Then
                            intKompPosNr += 1
                            strPosNr = intKompPosNr.ToString
                        End If

                        .WriteStartElement("FormFieldContent")
                        .WriteStartElement("Name")
                        ' The numbered name, e.g. "PosNr2", ties this value to row two of the
                        ' form, together with PosAngaben2 and PosStunden2.
                        .WriteString("PosNr" & intRowCount.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Value")
                        .WriteString(strPosNr)
                        .WriteEndElement()
                        .WriteEndElement()

                        .WriteStartElement("FormFieldContent")
                        .WriteStartElement("Name")
                        .WriteString("PosAngaben" & intRowCount.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Value")
                        ' Every entry has a PosAngaben key, so the lookup cannot miss; a Nothing
                        ' value there would throw at ToString and end the whole write through the
                        ' Catch.
                        .WriteString(BautagebuchEntry.Item("PosAngaben").ToString)
                        .WriteEndElement()
                        .WriteEndElement()

                        strPosNr = ""
                        ' Notes have no PosStunden key and stay empty; activities with a zero
                        ' duration also stay empty.
                        If BautagebuchEntry.TryGetValue("PosStunden", varPosNr) Then
                            Dim dblPosStunden = CDbl(BautagebuchEntry("PosStunden"))
                            ' The "0.00" format uses the current culture, so 2.5 hours is written
                            ' as "2.50" or "2,50" depending on the machine's decimal separator.
                            If dblPosStunden <> 0 Then strPosNr = dblPosStunden.ToString("0.00")
                        End If

                        .WriteStartElement("FormFieldContent")
                        .WriteStartElement("Name")
                        .WriteString("PosStunden" & intRowCount.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Value")
                        .WriteString(strPosNr)
                        .WriteEndElement()
                        .WriteEndElement()

                    Next

                    ' Alle Positionsangaben zusätzlich zusammengefasst als Notizen
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Notizen")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    ' All position texts, from activities and notes, are repeated as one
                    ' CRLF-joined text in a single Notizen field, in the same order as the
                    ' numbered rows.
                    .WriteString(String.Join(vbCrLf, Bautagebuch.PosDetails.Select(Function(dic) dic.Item("PosAngaben"))))
                    .WriteEndElement()
                    .WriteEndElement()

                    ' These three lists run in parallel: entry i of each belongs to the i-th
                    ' planned employee, and after padding they have one entry per entry of
                    ' AppSettings.Mitarbeiter.
                    Dim lisMitarb As New List(Of String)
                    Dim lisMitarbStunden As New List(Of Double)
                    Dim lisMitarbZeit As New List(Of String)

                    For Each itm In pProjekt.ItemsSource
                        ' Positions with Nummer "9999" are left out; every other employee position
                        ' of the plan gets one slot in each of the three lists.
                        If itm.Typ = Settings.PositionTyp.Mitarbeiter AndAlso itm.Nummer <> "9999" Then ' Mitarbeiter aus dem Plan
                            ' Gesamtzeit hier ermitteln, um Stunden nur 1 x je Mitarbeiter zu berücksichtigen
                            ' ----------------------------------------------------------------------------------
                            Dim index = AppSettings.Mitarbeiter.FindIndex(Function(ma) ma.Nummer = itm.Nummer)
                            ' An employee not found in the global list gets an empty name
                            ' selection and zero hours, and no time rows can be matched for them
                            ' below.
                            If index < 0 Then
                                lisMitarb.Add(String.Empty)
                                lisMitarbStunden.Add(0D)
                            Else
                                ' The stored value is the 1-based index into
                                ' AppSettings.Mitarbeiter, matching the ExportOption numbers
                                ' written with each ListOption, so the form preselects that
                                ' employee.
                                lisMitarb.Add((index + 1).ToString)
                                ' Hours are summed from the plan position's wage lines, not from
                                ' the kommt/geht rows, so each employee counts once however many
                                ' time rows they have.
                                Dim dblStunden = GetStundenRechnen(itm)
                                lisMitarbStunden.Add(dblStunden)
                            End If

                            ' Ankommen und Gehen
                            Dim drSel As DataRow() = Nothing

                            If index >= 0 Then
                                ' Rows are filtered by the employee's RecordNr from the global
                                ' list; DataTable.Select returns an empty array when nothing
                                ' matches.
                                drSel = dsKommtGeht.Tables(0).Select("MitarbeiterRecNr = " & AppSettings.Mitarbeiter(index).RecordNr.ToString)
                            End If

                            ' "-" marks an employee with no time rows, unlike the empty string
                            ' used for padded slots below.
                            If IsNothing(drSel) OrElse drSel.Length = 0 Then
                                lisMitarbZeit.Add("-")
                            Else
                                Dim strEntry = String.Empty
                                For Each drHere In drSel
                                    ' Intervals with both times at midnight are left out of the
                                    ' employee's text.
                                    If CDate(drHere("Zeitkommt")).ToString("HH:mm") & "-" & CDate(drHere("ZeitGeht")).ToString("HH:mm") <> "00:00-00:00" Then
                                        strEntry &= CDate(drHere("Zeitkommt")).ToString("HH:mm") & "-" & CDate(drHere("ZeitGeht")).ToString("HH:mm") & Space(1)
                                        ' The wage-type name is appended in brackets when the row
                                        ' has a positive wage-type number that exists in the
                                        ' global list. Example result: "07:00-12:00 (X)
                                        ' 12:30-16:00 ", with a trailing space.
                                        If Not IsDBNull(drHere("LohnartRecNr_1")) AndAlso CInt(drHere("LohnartRecNr_1")) > 0 Then
                                            Dim intLhnNr = CInt(drHere("LohnartRecNr_1"))
                                            Dim lhn = AppSettings.Lohnarten.FirstOrDefault(Function(lh) lh.RecordNr = intLhnNr)
                                            If Not IsNothing(lhn) Then
                                                strEntry &= "(" & lhn.Bezeichnung & ") "
                                            End If
                                        End If
                                    End If
                                Next
                                lisMitarbZeit.Add(strEntry)
                            End If

                        End If
                    Next

                    ' Padding all three lists to the global employee count lets the field loops
                    ' below index every slot from 0 to Count - 1 without a range check. When more
                    ' planned employees exist than global ones, the extra entries are not written
                    ' by those loops.
                    For ii = lisMitarb.Count To AppSettings.Mitarbeiter.Count - 1
                        lisMitarb.Add(String.Empty)
                    Next
                    For ii = lisMitarbStunden.Count To AppSettings.Mitarbeiter.Count - 1
                        lisMitarbStunden.Add(0D)
                    Next
                    For ii = lisMitarbZeit.Count To AppSettings.Mitarbeiter.Count - 1
                        lisMitarbZeit.Add(String.Empty)
                    Next

                    ' One MitarbName field is written per global employee, not per planned one, so
                    ' the form always receives the same number of name fields.
                    For intMitarbIndex = 1 To AppSettings.Mitarbeiter.Count
                        .WriteStartElement("FormFieldContent")
                        .WriteStartElement("Name")
                        .WriteString("MitarbName" & intMitarbIndex.ToString)
                        .WriteEndElement()

                        .WriteStartElement("Value")
                        ' intMitarbIndex runs from 1, so the list index is one lower.
                        .WriteString(lisMitarb(intMitarbIndex - 1))
                        .WriteEndElement()

                        Dim intNum = 0
                        ' Each name field carries the complete option list, so with N employees
                        ' the file holds N times N ListOption elements.
                        For Each itm In AppSettings.Mitarbeiter
                            intNum += 1
                            .WriteStartElement("ListOption")
                            .WriteStartElement("DisplayOption")
                            .WriteString(itm.Name1)
                            .WriteEndElement()
                            .WriteStartElement("ExportOption")
                            ' Export values are 1..N in global list order, the same numbering
                            ' stored in lisMitarb.
                            .WriteString(intNum.ToString)
                            .WriteEndElement()
                            .WriteEndElement()
                        Next

                        .WriteEndElement()
                    Next

                    ' Arbeitszeiten des Mitarbeiters
                    '-------------------------------

                    For intMitarbIndex = 1 To AppSettings.Mitarbeiter.Count
                        ' Times are written for every slot, including the "-" and empty padding
                        ' entries.
                        .WriteStartElement("FormFieldContent")
                        .WriteStartElement("Name")
                        .WriteString("MitarbArbeitszeiten" & intMitarbIndex.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Value")
                        .WriteString(lisMitarbZeit(intMitarbIndex - 1))
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    For intMitarbIndex = 1 To AppSettings.Mitarbeiter.Count
                        .WriteStartElement("FormFieldContent")
                        .WriteStartElement("Name")
                        .WriteString("MitarbStunden" & intMitarbIndex.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Value")
                        ' Zero hours leave the Value element empty; non-zero hours go through
                        ' ConvertHoursToHHMMString.
                        If lisMitarbStunden(intMitarbIndex - 1) <> 0D Then
                            .WriteString(DateTimeFunctions.ConvertHoursToHHMMString(lisMitarbStunden(intMitarbIndex - 1), False))
                        End If
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    ' Firmenname
                    .WriteStartElement("FormFieldContent")
                    .WriteStartElement("Name")
                    .WriteString("Firmenname")
                    .WriteEndElement()
                    .WriteStartElement("Value")
                    ' The company name is the last form field written, right before the root is
                    ' closed.
                    .WriteString(pstrFirmenname)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' Closes PdfFileContent; the file is complete only after Flush and Close run.
                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With
            End Using


        Catch ex As Exception
            ' Errors are shown and swallowed, so a partially written form file can remain on disk.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a small report file that holds only the path of a site log PDF under
    ''' Report/Variablen/PdfDateipfad. Unlike most writers it does not delete the old file first;
    ''' XmlWriter.Create overwrites it.
    ''' </summary>
    Public Shared Sub WriteXMLFile_BautagebuchPDFFile(pstrXMLFile As String, pstrPDFFile As String)
        Try

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = "   "
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung für das Bautagebuch (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    ' Uses the Report/Variablen layout of the other reports, so a report template
                    ' can read the PDF path like any other variable.
                    .WriteStartElement("Report")

                    ' Pfad der PDF-Datei des Bautagebuchs
                    .WriteStartElement("Variablen")
                    .WriteStartElement("PdfDateipfad")
                    .WriteString(pstrPDFFile)
                    .WriteEndElement()
                    .WriteEndElement()

                    ' check if open elements were closed and everything was written to the XmlWriter
                    .WriteEndElement()
                    ' The WriteEndElement just before closes the Report root; Flush then pushes
                    ' the buffered output to the file.
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the photo documentation report: notes as a header, a project label, and one Image
    ''' element per selected photo with its path, note and a date taken from the path by
    ''' ExtractAufnahmeDatum.
    ''' </summary>
    Public Shared Sub WriteXMLFile_BildDoku(pstrXMLFile As String, pPhotosAuswahl As List(Of DataObjectPhotoAuflistung), pstrNotizen As String, pstrPrjNr As String, pstrSuchbegriff As String)

        Dim strProjekt = String.Empty
        Try

            ' The label follows the same pattern as in the site log, "1234 (Suchbegriff)", and is
            ' just the number when the search term is empty.
            strProjekt &= pstrPrjNr & If(String.IsNullOrEmpty(pstrSuchbegriff), "", " (" & pstrSuchbegriff & ")")

            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Bilder-Dokumentation aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' The free notes passed in are written as the report header text.
                    .WriteStartElement("Header")
                    .WriteString(pstrNotizen)
                    .WriteEndElement()

                    ' Projekt
                    .WriteStartElement("Projekt")
                    .WriteString(strProjekt)
                    .WriteEndElement()

                    ' Loop through the images and write the path and annotation for each image.
                    For Each itm In pPhotosAuswahl
                        ' Photos that are not selected are skipped, so the report lists only the
                        ' user's choice, in list order.
                        If itm.IsSelected Then
                            ' "Aufnahmedatum" --> Ableitung aus dem Dateipfad
                            Dim strAufnahmeDatum = ExtractAufnahmeDatum(itm.ImageSource)
                            .WriteStartElement("Image")
                            .WriteStartElement("Path")
                            .WriteString(itm.ImageSource)
                            .WriteEndElement()
                            .WriteStartElement("Description")
                            .WriteString(itm.Notizen)
                            .WriteEndElement()
                            .WriteStartElement("RecordDate")
                            ' May be empty when the path does not carry a parsable date.
                            .WriteString(strAufnahmeDatum)
                            .WriteEndElement()
                            .WriteEndElement()
                        End If
                    Next

                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the monthly working-time documentation from the month of pdatStart, optionally for
    ''' one selected employee. Returns False without creating a file when the query yields no rows,
    ''' False after an error, and True after a successful write. Rows are sorted so each employee's
    ''' days are contiguous; the writer then emits a Mitarbeiter header with the month's total
    ''' before that employee's first Tag element.
    ''' </summary>
    Public Shared Function WriteXMLFile_DokumentationArbeitzszeit(pstrXMLFile As String, pdatStart As DateTime, pMitarbeiterSelected As DataObjectMitarbeiter) As Boolean

        Try

            Dim lisReport = ProjektData.GetDataReportDokumentationArbeitszeit(pdatStart, pMitarbeiterSelected)
            ' Returning before the delete means an empty month leaves an earlier file untouched;
            ' callers rely on the False result instead.
            If lisReport.Count = 0 Then
                Return False
            End If


            ' The grouping below depends on this order: each change of Nummer while iterating
            ' starts a new employee header, so all rows of one employee must be adjacent.
            lisReport.Sort(AddressOf DataObjects.DataObjectDokumentationArbeitszeit.SortDokuArbeitszeitByNameTagStunden)

            ' The month name comes from GetMonatName; the year is appended below to form the
            ' MonatJahr value.
            Dim strMonat = DateTimeFunctions.GetMonatName(pdatStart, False)

            Dim strMonatJahr = strMonat & Space(1) & DatePart(DateInterval.Year, pdatStart).ToString()

            ' Legende {Legende}
            Dim strLegende = String.Empty
            ' The legend lists every standard project as "short = long" joined by ", ". Example:
            ' two entries A/X and B/Y give "A = X, B = Y".
            For Each itm In AppSettings.ProjektListStandard
                strLegende &= itm.KurzBezeichnung & " = " & itm.Bezeichnung & ", "
            Next
            ' Removes the trailing ", " left by the loop; with no standard projects the legend
            ' stays empty.
            If strLegende.Length > 0 Then strLegende = strLegende.Substring(0, strLegende.Length - 2)


            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Dokumentation Arbeitszeiten (Monat) aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("Legende")
                    .WriteString(strLegende)
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    Dim lastMitarbeiterNr = String.Empty
                    For Each itm In lisReport
                        ' A new Nummer means the first row of the next employee in sort order;
                        ' writing the header here puts it before that employee's Tag rows.
                        If itm.Nummer <> lastMitarbeiterNr Then
                            lastMitarbeiterNr = itm.Nummer
                            ' FindAll scans the whole list, so the total covers all of this
                            ' employee's rows regardless of position.
                            Dim lisMitarbeiter = lisReport.FindAll(Function(ds) ds.Nummer = lastMitarbeiterNr)
                            Dim dblArbeitszeitSumme As Double = 0
                            For Each mt In lisMitarbeiter
                                ' Only positive hours count: rows of 8.0, 0 and -1.5 hours total
                                ' 8.00.
                                If mt.Stunden > 0 Then dblArbeitszeitSumme += mt.Stunden
                            Next

                            .WriteStartElement("Mitarbeiter")
                            .WriteStartElement("Nummer")
                            .WriteString(itm.Nummer)
                            .WriteEndElement()
                            .WriteStartElement("Name1")
                            .WriteString(itm.Name)
                            .WriteEndElement()
                            .WriteStartElement("MonatJahr")
                            .WriteString(strMonatJahr)
                            .WriteEndElement()
                            .WriteStartElement("Summe")
                            ' The total uses "0.00" and the current culture's decimal separator.
                            .WriteString(dblArbeitszeitSumme.ToString("0.00"))
                            .WriteEndElement()

                            .WriteEndElement()
                        End If
                        ' Each Tag repeats the employee Nummer so the report can attach it to the
                        ' matching Mitarbeiter header.
                        .WriteStartElement("Tag")
                        .WriteStartElement("Nummer")
                        .WriteString(itm.Nummer)
                        .WriteEndElement()
                        .WriteStartElement("TagNr")
                        .WriteString(itm.Tag.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Beginn")
                        .WriteString(itm.ZeitKommt)
                        .WriteEndElement()
                        .WriteStartElement("Ende")
                        .WriteString(itm.ZeitGeht)
                        .WriteEndElement()
                        .WriteStartElement("ZeitArt")
                        ' ZeitArt is always empty here.
                        .WriteString(String.Empty)
                        .WriteEndElement()
                        ' Days with zero or negative hours get an empty DauerSumme instead of
                        ' "0.00".
                        If itm.Stunden > 0 Then
                            .WriteStartElement("DauerSumme")
                            .WriteString(itm.Stunden.ToString("0.00"))
                            .WriteEndElement()
                        Else
                            .WriteStartElement("DauerSumme")
                            .WriteString(String.Empty)
                            .WriteEndElement()
                        End If
                        .WriteStartElement("LohnArt")
                        .WriteString(itm.LohnArt)
                        .WriteEndElement()
                        .WriteStartElement("StdPrj")
                        .WriteString(itm.StdPrj)
                        .WriteEndElement()
                        .WriteStartElement("Bemerkung")
                        .WriteString(itm.Bemerkung)
                        .WriteEndElement()

                        .WriteEndElement()
                    Next

                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

            ' Reached only after the Using block has closed the writer.
            Return True

        Catch ex As Exception
            ' On error the user sees the message and the caller gets False.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the weekly crew overview. The data call itself sets pbolDataExist, and the method
    ''' stops when it is False. Rows are sorted by crew name; each distinct crew gets a Kolonne
    ''' element with a running number, and that number is stored back on every row so the second
    ''' pass can write MitarbProjekte rows linked by KolonneNr.
    ''' </summary>
    Public Shared Sub WriteXMLFile_KolonnenübersichtWoche(pstrXMLFile As String, pdatStichtag As DateTime, pintArbeitstage As Integer, pbolSeitenumbruchKolonne As Boolean, ByRef pbolDataExist As Boolean)

        Try

            ' pbolDataExist is passed ByRef into the query, which decides it; this method only
            ' reads it.
            Dim lisReport = ProjektData.GetDataReportKolonnenübersichtWoche(pdatStichtag, pbolDataExist)

            ' As in the other weekly report, returning here skips the delete, so an older file is
            ' left as it was.
            If Not pbolDataExist Then
                Return
            End If

            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then File.Delete(pstrXMLFile)

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings() With {.Indent = True, .IndentChars = "   ", .Encoding = Encoding.UTF8}

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Kolonnenübersicht (Woche) aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("Datum_von")
                    .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                    .WriteEndElement()
                    .WriteStartElement("Seitenumbruch_nach_Kolonne")
                    ' Written as literal "True"/"False", not through XmlConvert, so the casing
                    ' differs from the boolean values of the day report.
                    .WriteString(If(pbolSeitenumbruchKolonne, "True", "False"))
                    .WriteEndElement()
                    .WriteStartElement("AnzWochenTage")
                    .WriteString(pintArbeitstage.ToString)
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    ' OrderBy with the default string comparer puts rows of the same crew next to
                    ' each other; it keeps the original order within a crew.
                    lisReport = lisReport.OrderBy(Of String)(Function(ds) ds.Kolonne).ToList

                    Dim lastKolonne = String.Empty
                    Dim intKolonneNr = 0
                    For Each itm In lisReport

                        ' A crew name change starts the next number. Example: crews "A", "A", "B"
                        ' give Kolonne 1 "A" and Kolonne 2 "B", and the rows get indexes 1, 1, 2.
                        If itm.Kolonne <> lastKolonne Then
                            intKolonneNr += 1
                            lastKolonne = itm.Kolonne
                            .WriteStartElement("Kolonne")
                            .WriteStartElement("Nr")
                            .WriteString(intKolonneNr.ToString)
                            .WriteEndElement()
                            .WriteStartElement("Name")
                            .WriteString(lastKolonne)
                            .WriteEndElement()
                            .WriteEndElement()
                        End If
                        ' Stored on each row so the second loop can write the crew number without
                        ' repeating the grouping.
                        itm.IndexKolonne = intKolonneNr
                    Next

                    ' The second pass writes rows in the same sorted order, after all Kolonne
                    ' elements.
                    For Each itm In lisReport
                        .WriteStartElement("MitarbProjekte")
                        .WriteStartElement("KolonneNr")
                        .WriteString(itm.IndexKolonne.ToString)
                        .WriteEndElement()
                        .WriteStartElement("MitarbName")
                        .WriteString(itm.Mitarbeiter)
                        .WriteEndElement()
                        .WriteStartElement("ProjekteMo")
                        .WriteString(itm.Montag)
                        .WriteEndElement()
                        .WriteStartElement("ProjekteDi")
                        .WriteString(itm.Dienstag)
                        .WriteEndElement()
                        .WriteStartElement("ProjekteMi")
                        .WriteString(itm.Mittwoch)
                        .WriteEndElement()
                        .WriteStartElement("ProjekteDo")
                        .WriteString(itm.Donnerstag)
                        .WriteEndElement()
                        .WriteStartElement("ProjekteFr")
                        .WriteString(itm.Freitag)
                        .WriteEndElement()
                        .WriteStartElement("ProjekteSa")
                        .WriteString(itm.Samstag)
                        .WriteEndElement()

                        .WriteEndElement()
                    Next

                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a report file holding a heading and one Image/Path element per screenshot path, in
    ''' list order.
    ''' </summary>
    Public Shared Sub WriteXMLFile_MitarbeiterStandardprojektÜbersicht(pstrXMLFile As String, pstrScreenshots As List(Of String), pstrÜberschrift As String)

        Try

            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then File.Delete(pstrXMLFile)

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings() With {.Indent = True, .IndentChars = "   ", .Encoding = Encoding.UTF8}

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Mitarbeiter-Standard-Projektübersicht aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("Ueberschrift")
                    .WriteString(pstrÜberschrift)
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen


                    ' An empty list gives a file with only the heading.
                    For Each strItem In pstrScreenshots
                        .WriteStartElement("Image")
                        .WriteStartElement("Path")
                        .WriteString(strItem)
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the quarter overview of employee absences. Year and quarter of pdatStart go into
    ''' Variablen, then legend entries with RGB colours are written: three fixed ones (None, P,
    ''' FEIERTAG) and one per standard project. Finally each report row becomes a Fehlzeiten element
    ''' with 3 × 31 day codes. The quarter data is fetched with pdatStart as the start date.
    ''' </summary>
    Public Shared Sub WriteXMLFile_MitarbeiterübersichtJahr(pstrXMLFile As String, pdatStart As DateTime)

        Try

            ' DatePart with Quarter gives 1 to 4; the report shows it as the Quartal variable.
            Dim intQuartal = DatePart(DateInterval.Quarter, pdatStart)
            Dim datMonatStart = pdatStart

            ' Legende {Legende}
            Dim strLegende = String.Empty
            For Each itm In AppSettings.ProjektListStandard
                strLegende &= itm.KurzBezeichnung & " = " & itm.Bezeichnung & ", "
            Next
            If strLegende.Length > 0 Then strLegende = strLegende.Substring(0, strLegende.Length - 2)


            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Mitarbeiter-Quartalsübersicht aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("Jahr")
                    .WriteString(DatePart(DateInterval.Year, pdatStart).ToString())
                    .WriteEndElement()
                    .WriteStartElement("Quartal")
                    .WriteString(intQuartal.ToString)
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    ' für alle Kürzel, die in der Datenbank auftauchen könnten ...
                    .WriteStartElement("Legende")
                    ' The legend maps codes to colours. "None" with white (255, 255, 255) stands
                    ' for cells with no code, with empty Kuerzel and Beschreibung.
                    .WriteStartElement("KuerzelId")
                    .WriteString("None")
                    .WriteEndElement()
                    .WriteStartElement("Kuerzel")
                    .WriteString(String.Empty)
                    .WriteEndElement()
                    .WriteStartElement("Beschreibung")
                    .WriteString(String.Empty)
                    .WriteEndElement()
                    .WriteStartElement("Rot")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Gruen")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Blau")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteEndElement() 'Legende

                    .WriteStartElement("Legende")
                    .WriteStartElement("KuerzelId")
                    ' Fixed entry for code "P" in (255, 255, 230).
                    .WriteString("P")
                    .WriteEndElement()
                    .WriteStartElement("Kuerzel")
                    .WriteString("P")
                    .WriteEndElement()
                    .WriteStartElement("Beschreibung")
                    .WriteString("Projekt")
                    .WriteEndElement()
                    .WriteStartElement("Rot")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Gruen")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Blau")
                    .WriteString("230")
                    .WriteEndElement()
                    .WriteEndElement() 'Legende

                    .WriteStartElement("Legende")
                    .WriteStartElement("KuerzelId")
                    ' Fixed entry for FEIERTAG with all three colour values at 0.
                    .WriteString("FEIERTAG")
                    .WriteEndElement()
                    .WriteStartElement("Kuerzel")
                    .WriteString("FEIERTAG")
                    .WriteEndElement()
                    .WriteStartElement("Beschreibung")
                    .WriteString("Feiertag")
                    .WriteEndElement()
                    .WriteStartElement("Rot")
                    .WriteString("0")
                    .WriteEndElement()
                    .WriteStartElement("Gruen")
                    .WriteString("0")
                    .WriteEndElement()
                    .WriteStartElement("Blau")
                    .WriteString("0")
                    .WriteEndElement()
                    .WriteEndElement() 'Legende


                    ' Each standard project gets a legend entry; colours come from the defaults
                    ' below unless a fixed project matches one of the named cases.
                    For Each item In AppSettings.ProjektListStandard
                        ' Default colour (204, 255, 204) for every standard project that is not
                        ' fixed or whose name matches no case.
                        Dim intRot = 204
                        Dim intGruen = 255
                        Dim intBlau = 204
                        ' The colour is chosen only for projects marked Fix, by exact Bezeichnung.
                        ' Example: a fixed "Urlaub" gets (0, 102, 204), while a non-fixed project
                        ' of the same name keeps the default.
                        If item.Fix Then
                            Select Case item.Bezeichnung
                                Case "Krankheit"
                                    intRot = 255
                                    intGruen = 0
                                    intBlau = 51
                                Case "Urlaub"
                                    intRot = 0
                                    intGruen = 102
                                    intBlau = 204
                                Case "Unentschuldigt"
                                    intRot = 255
                                    intGruen = 153
                                    intBlau = 204
                                Case "Schule"
                                    intRot = 255
                                    intGruen = 140
                                    intBlau = 0
                            End Select
                        End If

                        Dim strKuerzel = item.KurzBezeichnung
                        Dim strBezeichnung = item.Bezeichnung

                        ' A standard project with short name "P" gets an empty code, so it does
                        ' not produce a second "P" entry next to the fixed one above.
                        If strKuerzel = "P" Then strKuerzel = String.Empty

                        .WriteStartElement("Legende")
                        .WriteStartElement("KuerzelId")
                        .WriteString(strKuerzel)
                        .WriteEndElement()
                        .WriteStartElement("Kuerzel")
                        .WriteString(strKuerzel)
                        .WriteEndElement()
                        .WriteStartElement("Beschreibung")
                        .WriteString(strBezeichnung)
                        .WriteEndElement()
                        .WriteStartElement("Rot")
                        .WriteString(intRot.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Gruen")
                        .WriteString(intGruen.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Blau")
                        .WriteString(intBlau.ToString)
                        .WriteEndElement()
                        .WriteEndElement() 'Legende
                    Next

                    ' The quarter's rows are fetched after the legend is written; each row carries
                    ' day values for three months.
                    Dim lisReport = ProjektData.GetDataReportMitarbeiterübersichtQuartal(datMonatStart)
                    datMonatStart = DateAdd(DateInterval.Month, 1, datMonatStart)

                    For Each itm In lisReport

                        ' One Fehlzeiten element per employee row, with the name first and then 93
                        ' day elements.
                        .WriteStartElement("Fehlzeiten")
                        ' Überschriftsteil
                        .WriteStartElement("MitarbeiterName")
                        .WriteString(itm.Name)
                        .WriteEndElement()

                        ' Tag Monat 1
                        .WriteStartElement("Mon1_Tag_1")
                        ' Month 1 days 1 to 31 are written in order; all 31 are written for every
                        ' month, and each value is taken from the report row as it is.
                        .WriteString(itm.M1_Tag01)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_2")
                        .WriteString(itm.M1_Tag02)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_3")
                        .WriteString(itm.M1_Tag03)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_4")
                        .WriteString(itm.M1_Tag04)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_5")
                        .WriteString(itm.M1_Tag05)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_6")
                        .WriteString(itm.M1_Tag06)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_7")
                        .WriteString(itm.M1_Tag07)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_8")
                        .WriteString(itm.M1_Tag08)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_9")
                        .WriteString(itm.M1_Tag09)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_10")
                        .WriteString(itm.M1_Tag10)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_11")
                        .WriteString(itm.M1_Tag11)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_12")
                        .WriteString(itm.M1_Tag12)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_13")
                        .WriteString(itm.M1_Tag13)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_14")
                        .WriteString(itm.M1_Tag14)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_15")
                        .WriteString(itm.M1_Tag15)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_16")
                        .WriteString(itm.M1_Tag16)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_17")
                        .WriteString(itm.M1_Tag17)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_18")
                        .WriteString(itm.M1_Tag18)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_19")
                        .WriteString(itm.M1_Tag19)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_20")
                        .WriteString(itm.M1_Tag20)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_21")
                        .WriteString(itm.M1_Tag21)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_22")
                        .WriteString(itm.M1_Tag22)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_23")
                        .WriteString(itm.M1_Tag23)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_24")
                        .WriteString(itm.M1_Tag24)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_25")
                        .WriteString(itm.M1_Tag25)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_26")
                        .WriteString(itm.M1_Tag26)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_27")
                        .WriteString(itm.M1_Tag27)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_28")
                        .WriteString(itm.M1_Tag28)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_29")
                        .WriteString(itm.M1_Tag29)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_30")
                        .WriteString(itm.M1_Tag30)
                        .WriteEndElement()
                        .WriteStartElement("Mon1_Tag_31")
                        .WriteString(itm.M1_Tag31)
                        .WriteEndElement()

                        ' Tag Monat 2
                        .WriteStartElement("Mon2_Tag_1")
                        ' Month 2 uses the same 31-element pattern with the Mon2 prefix.
                        .WriteString(itm.M2_Tag01)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_2")
                        .WriteString(itm.M2_Tag02)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_3")
                        .WriteString(itm.M2_Tag03)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_4")
                        .WriteString(itm.M2_Tag04)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_5")
                        .WriteString(itm.M2_Tag05)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_6")
                        .WriteString(itm.M2_Tag06)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_7")
                        .WriteString(itm.M2_Tag07)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_8")
                        .WriteString(itm.M2_Tag08)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_9")
                        .WriteString(itm.M2_Tag09)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_10")
                        .WriteString(itm.M2_Tag10)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_11")
                        .WriteString(itm.M2_Tag11)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_12")
                        .WriteString(itm.M2_Tag12)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_13")
                        .WriteString(itm.M2_Tag13)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_14")
                        .WriteString(itm.M2_Tag14)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_15")
                        .WriteString(itm.M2_Tag15)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_16")
                        .WriteString(itm.M2_Tag16)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_17")
                        .WriteString(itm.M2_Tag17)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_18")
                        .WriteString(itm.M2_Tag18)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_19")
                        .WriteString(itm.M2_Tag19)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_20")
                        .WriteString(itm.M2_Tag20)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_21")
                        .WriteString(itm.M2_Tag21)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_22")
                        .WriteString(itm.M2_Tag22)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_23")
                        .WriteString(itm.M2_Tag23)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_24")
                        .WriteString(itm.M2_Tag24)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_25")
                        .WriteString(itm.M2_Tag25)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_26")
                        .WriteString(itm.M2_Tag26)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_27")
                        .WriteString(itm.M2_Tag27)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_28")
                        .WriteString(itm.M2_Tag28)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_29")
                        .WriteString(itm.M2_Tag29)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_30")
                        .WriteString(itm.M2_Tag30)
                        .WriteEndElement()
                        .WriteStartElement("Mon2_Tag_31")
                        .WriteString(itm.M2_Tag31)
                        .WriteEndElement()

                        ' Tag Monat 3
                        .WriteStartElement("Mon3_Tag_1")
                        ' Month 3 completes the quarter with the Mon3 prefix.
                        .WriteString(itm.M3_Tag01)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_2")
                        .WriteString(itm.M3_Tag02)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_3")
                        .WriteString(itm.M3_Tag03)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_4")
                        .WriteString(itm.M3_Tag04)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_5")
                        .WriteString(itm.M3_Tag05)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_6")
                        .WriteString(itm.M3_Tag06)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_7")
                        .WriteString(itm.M3_Tag07)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_8")
                        .WriteString(itm.M3_Tag08)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_9")
                        .WriteString(itm.M3_Tag09)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_10")
                        .WriteString(itm.M3_Tag10)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_11")
                        .WriteString(itm.M3_Tag11)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_12")
                        .WriteString(itm.M3_Tag12)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_13")
                        .WriteString(itm.M3_Tag13)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_14")
                        .WriteString(itm.M3_Tag14)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_15")
                        .WriteString(itm.M3_Tag15)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_16")
                        .WriteString(itm.M3_Tag16)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_17")
                        .WriteString(itm.M3_Tag17)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_18")
                        .WriteString(itm.M3_Tag18)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_19")
                        .WriteString(itm.M3_Tag19)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_20")
                        .WriteString(itm.M3_Tag20)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_21")
                        .WriteString(itm.M3_Tag21)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_22")
                        .WriteString(itm.M3_Tag22)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_23")
                        .WriteString(itm.M3_Tag23)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_24")
                        .WriteString(itm.M3_Tag24)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_25")
                        .WriteString(itm.M3_Tag25)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_26")
                        .WriteString(itm.M3_Tag26)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_27")
                        .WriteString(itm.M3_Tag27)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_28")
                        .WriteString(itm.M3_Tag28)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_29")
                        .WriteString(itm.M3_Tag29)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_30")
                        .WriteString(itm.M3_Tag30)
                        .WriteEndElement()
                        .WriteStartElement("Mon3_Tag_31")
                        .WriteString(itm.M3_Tag31)
                        .WriteEndElement()

                        ' Closes this employee's Fehlzeiten element before the next row.
                        .WriteEndElement()
                    Next

                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With

            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the monthly employee overview for the month of pdatStichtag. Report rows are fetched
    ''' and, if there are none, pbolDataExist is set to False and nothing is written. Otherwise it
    ''' writes month, year and legend text, colour legend entries like the quarter report, and one
    ''' Fehlzeiten element per employee with 31 day values.
    ''' </summary>
    Public Shared Sub WriteXMLFile_MitarbeiterübersichtMonat(pstrXMLFile As String, pdatStichtag As DateTime, ByRef pbolDataExist As Boolean)

        Try

            ' The query runs first so the empty check can decide about pbolDataExist before any
            ' file work.
            Dim lisReport = ProjektData.GetDataReportMitarbeiterübersichtMonat(pdatStichtag)

            ' Legende {Legende}
            Dim strLegende = String.Empty
            For Each itm In AppSettings.ProjektListStandard
                strLegende &= itm.KurzBezeichnung & " = " & itm.Bezeichnung & ", "
            Next
            If strLegende.Length > 0 Then strLegende = strLegende.Substring(0, strLegende.Length - 2)

            ' The caller reads pbolDataExist to decide whether to open the report; the old file is
            ' left as it was in the empty case.
            If lisReport.Count = 0 Then
                pbolDataExist = False
                Return
            Else
                pbolDataExist = True
            End If


            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Mitarbeiterübersicht (Monat) aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    ' Month and year go out as plain numbers, e.g. "3" and the four-digit year,
                    ' without leading zeros.
                    .WriteStartElement("Monat")
                    .WriteString(DatePart(DateInterval.Month, pdatStichtag).ToString())
                    .WriteEndElement()
                    .WriteStartElement("Jahr")
                    .WriteString(DatePart(DateInterval.Year, pdatStichtag).ToString())
                    .WriteEndElement()
                    .WriteStartElement("LegendeText")
                    .WriteString(strLegende)
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    ' Same colour scheme as the quarter report, but these legend entries carry no
                    ' Beschreibung element and there is no FEIERTAG entry.
                    .WriteStartElement("Legende")
                    .WriteStartElement("KuerzelId")
                    .WriteString("None")
                    .WriteEndElement()
                    .WriteStartElement("Kuerzel")
                    .WriteString(String.Empty)
                    .WriteEndElement()
                    .WriteStartElement("Rot")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Gruen")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Blau")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteEndElement() 'Legende

                    .WriteStartElement("Legende")
                    .WriteStartElement("KuerzelId")
                    .WriteString("P")
                    .WriteEndElement()
                    .WriteStartElement("Kuerzel")
                    .WriteString("P")
                    .WriteEndElement()
                    .WriteStartElement("Rot")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Gruen")
                    .WriteString("255")
                    .WriteEndElement()
                    .WriteStartElement("Blau")
                    .WriteString("230")
                    .WriteEndElement()
                    .WriteEndElement() 'Legende

                    For Each itm In AppSettings.ProjektListStandard
                        Dim intRot = 204
                        Dim intGruen = 255
                        Dim intBlau = 204
                        If itm.Fix Then
                            Select Case itm.Bezeichnung
                                Case "Krankheit"
                                    intRot = 255
                                    intGruen = 0
                                    intBlau = 51
                                Case "Urlaub"
                                    intRot = 0
                                    intGruen = 102
                                    intBlau = 204
                                Case "Unentschuldigt"
                                    intRot = 255
                                    intGruen = 153
                                    intBlau = 204
                                Case "Schule"
                                    intRot = 255
                                    intGruen = 140
                                    intBlau = 0
                            End Select
                        End If
                        Dim strKuerzel = itm.KurzBezeichnung
                        ' As in the quarter report, a standard project with short name "P" gets an
                        ' empty code so the fixed "P" entry is not repeated.
                        If strKuerzel = "P" Then strKuerzel = String.Empty
                        .WriteStartElement("Legende")
                        .WriteStartElement("KuerzelId")
                        .WriteString(strKuerzel)
                        .WriteEndElement()
                        .WriteStartElement("Kuerzel")
                        .WriteString(strKuerzel)
                        .WriteEndElement()
                        .WriteStartElement("Rot")
                        .WriteString(intRot.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Gruen")
                        .WriteString(intGruen.ToString)
                        .WriteEndElement()
                        .WriteStartElement("Blau")
                        .WriteString(intBlau.ToString)
                        .WriteEndElement()
                        .WriteEndElement() 'Legende
                    Next

                    ' Each employee row gives one Fehlzeiten element with Tag_1 to Tag_31, taken
                    ' from the row's Tag01 to Tag31 values.
                    For Each itm In lisReport
                        .WriteStartElement("Fehlzeiten")
                        ' Überschriftsteil
                        .WriteStartElement("MitarbeiterName")
                        .WriteString(itm.Name)
                        .WriteEndElement()
                        .WriteStartElement("Tag_1")
                        .WriteString(itm.Tag01)
                        .WriteEndElement()
                        .WriteStartElement("Tag_2")
                        .WriteString(itm.Tag02)
                        .WriteEndElement()
                        .WriteStartElement("Tag_3")
                        .WriteString(itm.Tag03)
                        .WriteEndElement()
                        .WriteStartElement("Tag_4")
                        .WriteString(itm.Tag04)
                        .WriteEndElement()
                        .WriteStartElement("Tag_5")
                        .WriteString(itm.Tag05)
                        .WriteEndElement()
                        .WriteStartElement("Tag_6")
                        .WriteString(itm.Tag06)
                        .WriteEndElement()
                        .WriteStartElement("Tag_7")
                        .WriteString(itm.Tag07)
                        .WriteEndElement()
                        .WriteStartElement("Tag_8")
                        .WriteString(itm.Tag08)
                        .WriteEndElement()
                        .WriteStartElement("Tag_9")
                        .WriteString(itm.Tag09)
                        .WriteEndElement()
                        .WriteStartElement("Tag_10")
                        .WriteString(itm.Tag10)
                        .WriteEndElement()
                        .WriteStartElement("Tag_11")
                        .WriteString(itm.Tag11)
                        .WriteEndElement()
                        .WriteStartElement("Tag_12")
                        .WriteString(itm.Tag12)
                        .WriteEndElement()
                        .WriteStartElement("Tag_13")
                        .WriteString(itm.Tag13)
                        .WriteEndElement()
                        .WriteStartElement("Tag_14")
                        .WriteString(itm.Tag14)
                        .WriteEndElement()
                        .WriteStartElement("Tag_15")
                        .WriteString(itm.Tag15)
                        .WriteEndElement()
                        .WriteStartElement("Tag_16")
                        .WriteString(itm.Tag16)
                        .WriteEndElement()
                        .WriteStartElement("Tag_17")
                        .WriteString(itm.Tag17)
                        .WriteEndElement()
                        .WriteStartElement("Tag_18")
                        .WriteString(itm.Tag18)
                        .WriteEndElement()
                        .WriteStartElement("Tag_19")
                        .WriteString(itm.Tag19)
                        .WriteEndElement()
                        .WriteStartElement("Tag_20")
                        .WriteString(itm.Tag20)
                        .WriteEndElement()
                        .WriteStartElement("Tag_21")
                        .WriteString(itm.Tag21)
                        .WriteEndElement()
                        .WriteStartElement("Tag_22")
                        .WriteString(itm.Tag22)
                        .WriteEndElement()
                        .WriteStartElement("Tag_23")
                        .WriteString(itm.Tag23)
                        .WriteEndElement()
                        .WriteStartElement("Tag_24")
                        .WriteString(itm.Tag24)
                        .WriteEndElement()
                        .WriteStartElement("Tag_25")
                        .WriteString(itm.Tag25)
                        .WriteEndElement()
                        .WriteStartElement("Tag_26")
                        .WriteString(itm.Tag26)
                        .WriteEndElement()
                        .WriteStartElement("Tag_27")
                        .WriteString(itm.Tag27)
                        .WriteEndElement()
                        .WriteStartElement("Tag_28")
                        .WriteString(itm.Tag28)
                        .WriteEndElement()
                        .WriteStartElement("Tag_29")
                        .WriteString(itm.Tag29)
                        .WriteEndElement()
                        .WriteStartElement("Tag_30")
                        .WriteString(itm.Tag30)
                        .WriteEndElement()
                        .WriteStartElement("Tag_31")
                        .WriteString(itm.Tag31)
                        .WriteEndElement()
                        .WriteEndElement()
                    Next

                    ' Closes the Report root after the last employee.
                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the hours record for a list of projects over an optional date range. For each project
    ''' it looks up customer and architect data with GetDataProjektAuswahlVelveLor, writes a Projekt
    ''' element, then one ProjektTag per day from GetDataProjektStundenNachweis. A project with no
    ''' day rows gets one placeholder day whose note explains that there is no data for the range.
    ''' </summary>
    Public Shared Sub WriteXMLFile_ProjektStundenNachweis(pstrXMLFile As String, plisPrj As List(Of DataObjectProjekt), pdatDatumVon As DateTime?, pdatDatumBis As DateTime?)

        Try

            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset As New XmlWriterSettings() With {.Indent = True, .IndentChars = "   ", .Encoding = Encoding.UTF8}

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Projekt-Stundennachweis aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("DatumVon")
                    ' A missing start or end date becomes an empty variable, meaning that side of
                    ' the range is open.
                    .WriteString(If(Not pdatDatumVon.HasValue, "", pdatDatumVon.Value.ToString("dd.MM.yyyy")))
                    .WriteEndElement()
                    .WriteStartElement("DatumBis")
                    .WriteString(If(Not pdatDatumBis.HasValue, "", pdatDatumBis.Value.ToString("dd.MM.yyyy")))
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    ' Projects are written one after another, each with its Projekt element
                    ' followed by its own ProjektTag elements.
                    For Each prj In plisPrj

                        Dim strMsg As String = ""
                        ' The VelveLor lookup uses the prefixed number, for example "P1234". Only
                        ' the first hit is used.
                        Dim lisVelveLorProj = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektAuswahlVelveLor(prj.Reparatur, strMsg, (If(prj.Reparatur, "R", "P") & prj.PrjNr), True)

                        ' A lookup error shows a message box and leaves the whole method; the
                        ' Using block still disposes the writer, so the file keeps only what was
                        ' written so far and later projects are skipped.
                        If Not String.IsNullOrEmpty(strMsg) Then
                            MessageBox.Show("Fehler beim Laden der Velvelor-Projekte." & vbCrLf & vbCrLf & strMsg, "WinPlaner - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                            Return
                        End If

                        ' Stays Nothing when the lookup returns nothing, which makes the address
                        ' and architect fall back below.
                        Dim oPrjDax As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor = Nothing
                        If lisVelveLorProj.Count > 0 Then
                            oPrjDax = lisVelveLorProj(0)
                        End If

                        ' Same R/P prefixing as the lookup key; it is also the key that links
                        ' every ProjektTag to this Projekt.
                        Dim strMPNr = If(prj.Reparatur, "R", "P") & prj.PrjNr
                        Dim strKdAnschrift = If(Not IsNothing(oPrjDax), oPrjDax.GetAnschrift, "")
                        ' The address from VelveLor takes precedence. prj.Kunde is used when there
                        ' is no hit or the address is empty. Architekt stays empty without a hit.
                        Dim strKdName = If(String.IsNullOrEmpty(strKdAnschrift), prj.Kunde, strKdAnschrift)
                        ' Architect address comes only from the lookup hit.
                        Dim strArchAdr = If(Not IsNothing(oPrjDax), oPrjDax.ArchAdresse, "")

                        .WriteStartElement("Projekt")
                        .WriteStartElement("ProjektNr")
                        .WriteString(strMPNr)
                        .WriteEndElement()
                        .WriteStartElement("Auftraggeber")
                        .WriteString(strKdName)
                        .WriteEndElement()
                        .WriteStartElement("Bezeichnung")
                        .WriteString(prj.PrjBezeichnung)
                        .WriteEndElement()
                        .WriteStartElement("Architekt")
                        .WriteString(strArchAdr)
                        .WriteEndElement()
                        .WriteEndElement() ' Projekt

                        ' Date bounds are passed through as nullable values; Nothing leaves that
                        ' side of the range open.
                        Dim lisOut = ProjektData.GetDataProjektStundenNachweis(prj, pdatDatumVon, pdatDatumBis)
                        ' The placeholder keeps each project visible in the report even without
                        ' data.
                        If lisOut.Count = 0 Then
                            Dim strHinweis = "Zu diesem Projekt liegen"
                            ' The range text depends on which bounds exist: only a start gives
                            ' "(vom dd.MM.yyyy)", both give "(vom dd.MM.yyyy bis dd.MM.yyyy)", and
                            ' none leaves out the bracket entirely.
                            If pdatDatumVon.HasValue Or pdatDatumBis.HasValue Then
                                strHinweis &= " im angebenen Zeitraum ("
                                If pdatDatumVon.HasValue Then
                                    strHinweis &= "vom " & pdatDatumVon.Value.ToString("dd.MM.yyyy")
                                End If
                                If pdatDatumBis.HasValue Then
                                    If pdatDatumVon.HasValue Then strHinweis &= " "
                                    strHinweis &= "bis " & pdatDatumBis.Value.ToString("dd.MM.yyyy")
                                End If
                                strHinweis &= ")"
                            End If
                            strHinweis &= " weder Zeitwerte noch Projekt-Notizen vor."
                            ' The placeholder day uses today's date and the default hour value,
                            ' which the loop below writes as a formatted number.
                            lisOut.Add(New DataObjectProjektStundenNachweis With {.ProjektNotizen = strHinweis, .Datum = Date.Today})
                        End If

                        ' Every day row repeats the prefixed project number so the report can
                        ' group days under their project.
                        For Each itm In lisOut
                            .WriteStartElement("ProjektTag")
                            .WriteStartElement("ProjektNr")
                            .WriteString(strMPNr)
                            .WriteEndElement()
                            .WriteStartElement("Datum")
                            .WriteString(itm.Datum.ToString("dd.MM.yyyy"))
                            .WriteEndElement()
                            .WriteStartElement("Stunden")
                            ' Hours use "0.00" in the current culture.
                            .WriteString(itm.Stunden.ToString("0.00"))
                            .WriteEndElement()
                            .WriteStartElement("ProjektNotizen")
                            .WriteString(itm.ProjektNotizen)
                            .WriteEndElement()
                            .WriteStartElement("Wetter")
                            .WriteString(itm.Wetter)
                            .WriteEndElement()
                            .WriteEndElement() ' ProjektTag
                        Next

                    Next

                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the day plan with one page per selected project. Extra info for all projects on
    ''' AppSettings.SelectedDate is loaded once, then three passes over the selected projects write
    ''' Projekt elements (header data, site address, weather, managers), Mitarbeiter elements and
    ''' Fahrzeug elements. All three are linked by the prefixed project number.
    ''' </summary>
    Public Shared Sub WriteXMLFile_TagesplanungProjektbezogen(pProjekte As List(Of DataObjectProjekt), pstrXMLFile As String, pdatStichtag As DateTime)

        Try

            ' Passing Nothing as the project number loads the extra info for all projects in one
            ' query; each project's weather is picked from it below. The date is the global
            ' SelectedDate, while the written Datum uses pdatStichtag.
            Dim dsPrjZusatz = ProjektData.GetDataProjektePlanZusatzInfo(AppSettings.SelectedDate, Nothing)

            ' Delete the file if it exists.  
            If File.Exists(pstrXMLFile) Then
                File.Delete(pstrXMLFile)
            End If

            ' XML Settings für die Erzeugung des Dokuments
            Dim xmlset = New XmlWriterSettings()
            xmlset.Indent = True
            xmlset.IndentChars = ("   ")
            xmlset.Encoding = Encoding.UTF8

            ' XML Document erstellen
            Using xmlwrt As XmlWriter = XmlWriter.Create(pstrXMLFile, xmlset)
                ' auf xmlwrt konzentrieren
                With xmlwrt
                    ' Schreiben des XMLs mit StartDocument
                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Tagesplanung projektbezogen (je Projekt eine Seite) aus WinPlaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Report")

                    ' Globale Variablen (d. h. im Verzeichnis übergeordnete Variablen)
                    .WriteStartElement("Variablen")
                    .WriteStartElement("Datum")
                    .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                    .WriteEndElement()
                    .WriteEndElement() ' Variablen

                    ' Projekte
                    For Each prj In pProjekte
                        ' Only selected projects are written, and all three passes use the same
                        ' check so the Projekt, Mitarbeiter and Fahrzeug elements match.
                        If prj.IsSelected Then
                            ' Example: a repair project "1234" becomes "R1234".
                            Dim strProjektnummer = If(prj.Reparatur, "R", "P") & prj.PrjNr

                            .WriteStartElement("Projekt")

                            ' Projektnummer
                            .WriteStartElement("ProjektNr")
                            .WriteString(strProjektnummer)
                            .WriteEndElement()

                            ' Datum
                            .WriteStartElement("Datum")
                            .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                            .WriteEndElement()

                            ' suchbegriff
                            .WriteStartElement("Bezeichnung")
                            .WriteString(prj.Suchbegriff)
                            .WriteEndElement()

                            .WriteStartElement("PrjStart")
                            ' Same midnight rule as in the day assignment report: 00:00 is written
                            ' as empty.
                            .WriteString(If(prj.PrjStart?.ToString("HH:mm") = "00:00", String.Empty, prj.PrjStart?.ToString("HH:mm")))
                            .WriteEndElement()

                            ' kunde
                            .WriteStartElement("Auftraggeber")
                            .WriteString(prj.Kunde)
                            .WriteEndElement()

                            ' Baustelle
                            Dim strBaustelle As String = String.Empty
                            ' Address data for the site is queried per project; only the first row
                            ' is used.
                            Dim dsAdresse = ProjektData.GetAdressdatenProjektVelveLor(prj.PrjNr, prj.Reparatur)
                            If dsAdresse.Tables(0).Rows.Count > 0 Then
                                ' BAdresse takes precedence when present. "»" characters are removed
                                ' from it, line breaks become spaces and lone line feeds are removed.
                                If Not IsDBNull(dsAdresse.Tables(0).Rows(0).Item("BAdresse")) Then
                                    strBaustelle = DataAccess.CStr(dsAdresse.Tables(0).Rows(0).Item("BAdresse"))
                                    strBaustelle = strBaustelle.Replace("»", Space(0))
                                    strBaustelle = strBaustelle.Replace(vbCrLf, Space(1))
                                    strBaustelle = strBaustelle.Replace(vbLf, Space(0))
                                End If

                                ' The fallback is used only when BAdresse was empty or DBNull. It
                                ' builds "street, postcode town" and skips parts that are DBNull,
                                ' so a missing street leaves just "postcode town".
                                If strBaustelle = String.Empty Then
                                    If Not IsDBNull(dsAdresse.Tables(0).Rows(0).Item("HStraße")) Then
                                        strBaustelle &= DataAccess.CStr(dsAdresse.Tables(0).Rows(0).Item("HStraße")) & ", "
                                    End If
                                    If Not IsDBNull(dsAdresse.Tables(0).Rows(0).Item("HPLZ")) Then
                                        strBaustelle &= DataAccess.CStr(dsAdresse.Tables(0).Rows(0).Item("HPLZ")) & Space(1)
                                    End If
                                    If Not IsDBNull(dsAdresse.Tables(0).Rows(0).Item("HOrt")) Then
                                        strBaustelle &= DataAccess.CStr(dsAdresse.Tables(0).Rows(0).Item("HOrt"))
                                    End If
                                End If
                            End If
                            .WriteStartElement("Baustelle")
                            .WriteString(strBaustelle)
                            .WriteEndElement()

                            ' erstes Telefon
                            .WriteStartElement("Telefon1")
                            ' Only one telephone number is known per project.
                            .WriteString(prj.Telefon)
                            .WriteEndElement()

                            ' zweites Telefon
                            .WriteStartElement("Telefon2")
                            ' Telefon2 is always written empty so the report has the element.
                            .WriteString(String.Empty)
                            .WriteEndElement()

                            ' Wetter ...
                            Dim strWetter As String = String.Empty
                            ' Without any extra-info rows for the day, every project gets an empty
                            ' weather value.
                            If dsPrjZusatz.Tables(0).Rows.Count > 0 Then
                                ' Single quotes in PrjNr are doubled because DataTable.Select
                                ' parses the filter as an expression with quoted string literals;
                                ' only the first match is used.
                                Dim drs = dsPrjZusatz.Tables(0).Select("PrjNr = '" & Replace(prj.PrjNr, "'", "''") & "'")
                                If drs.Length > 0 Then
                                    strWetter = DataAccess.CStr(drs(0).Item("Wetter"))
                                End If
                            End If
                            .WriteStartElement("Wetter_Projekt")
                            .WriteString(strWetter)
                            .WriteEndElement()

                            ' Projektnotizen {Notizen_Projekt}
                            .WriteStartElement("Notizen_Projekt")
                            .WriteString(prj.Notizen)
                            .WriteEndElement()

                            ' Üblicherweise "Bauleiter" und "Tech. Leiter" als feste Zeilen unterhalb
                            Dim strBauleiter As String = String.Empty
                            Dim strTLeiter As String = String.Empty
                            ' The first position flagged BL and the first flagged TL give the two
                            ' manager names; either may be empty.
                            Dim StdPoBL = prj.ItemsSource.Find(Function(fc) fc.BL)
                            Dim StdPoTL = prj.ItemsSource.Find(Function(fc) fc.TL)

                            If Not IsNothing(StdPoBL) Then strBauleiter = StdPoBL.Name
                            If Not IsNothing(StdPoTL) Then strTLeiter = StdPoTL.Name

                            .WriteStartElement("Bauleiter")
                            .WriteString(strBauleiter)
                            .WriteEndElement()

                            .WriteStartElement("Techn_Leiter")
                            .WriteString(strTLeiter)
                            .WriteEndElement()

                            .WriteEndElement() ' Projekt
                        End If
                    Next

                    ' Mitarbeiter
                    For Each prj In pProjekte
                        ' Second pass: one Mitarbeiter element per employee position, in project
                        ' order.
                        If prj.IsSelected Then

                            ' Loop through all projects to output tblPlan (Mitarbeiter) data.
                            For Each pos In prj.ItemsSource
                                ' Only employee positions are written here; vehicles and machines
                                ' are handled in the third pass.
                                If pos.Typ = Settings.PositionTyp.Mitarbeiter Then ' 0 = MA
                                    .WriteStartElement("Mitarbeiter")

                                    .WriteStartElement("Datum")
                                    .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                                    .WriteEndElement()

                                    .WriteStartElement("ProjektNr")
                                    ' The prefix rule matches the Projekt element so each employee
                                    ' row can be linked to its project page.
                                    .WriteString(If(prj.Reparatur, "R", "P") & prj.PrjNr)
                                    .WriteEndElement()

                                    .WriteStartElement("Name")
                                    .WriteString(pos.Name)
                                    .WriteEndElement()

                                    .WriteEndElement() ' Mitarbeiter
                                End If
                            Next
                        End If
                    Next
                    ' Fahrzeuge und Geräte
                    For Each prj In pProjekte
                        ' Third pass: vehicles and machines together, both written as Fahrzeug
                        ' elements.
                        If prj.IsSelected Then
                            ' Tracks whether the project produced at least one Fahrzeug row.
                            Dim bolBlank = False
                            For Each pos In prj.ItemsSource
                                ' Or evaluates both comparisons; either type counts as a Fahrzeug
                                ' row.
                                If pos.Typ = Settings.PositionTyp.Fahrzeug Or pos.Typ = Settings.PositionTyp.Maschine Then  ' 1 = Fahrzeug, 2 = Geräte
                                    bolBlank = True
                                    .WriteStartElement("Fahrzeug")

                                    .WriteStartElement("Datum")
                                    .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                                    .WriteEndElement()

                                    .WriteStartElement("ProjektNr")
                                    .WriteString(If(prj.Reparatur, "R", "P") & prj.PrjNr)
                                    .WriteEndElement()

                                    .WriteStartElement("FahrzeugBezeichnung")
                                    .WriteString(pos.Name)
                                    .WriteEndElement()

                                    .WriteEndElement() ' Fahrzeug
                                End If
                            Next

                            ' A project without vehicles or machines gets one Fahrzeug row with an
                            ' empty name, so every selected project has at least one row in this
                            ' section.
                            If Not bolBlank Then
                                .WriteStartElement("Fahrzeug")

                                .WriteStartElement("Datum")
                                .WriteString(pdatStichtag.ToString("dd.MM.yyyy"))
                                .WriteEndElement()

                                .WriteStartElement("ProjektNr")
                                .WriteString(If(prj.Reparatur, "R", "P") & prj.PrjNr)
                                .WriteEndElement()

                                .WriteStartElement("FahrzeugBezeichnung")
                                .WriteString(String.Empty)
                                .WriteEndElement()

                                .WriteEndElement() ' Fahrzeug

                            End If
                        End If
                    Next

                    ' Closes the Report root after the last Fahrzeug element.
                    .WriteEndElement()
                    ' check if open elements were closed and everything was written to the XmlWriter
                    .Flush()
                    ' final close
                    .Close()
                End With
            End Using

        Catch ex As Exception
            ' Errors are shown and not rethrown; the file may be incomplete when this path is
            ' taken.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
