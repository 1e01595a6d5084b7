' Loads and changes the data shown by an info-center style front end: absences, app projects,
' print lists, reminders, birthdays, weather, general greeting data, imported photos, documents
' and times, supplier bookings, open receivables, newsletters, Outlook appointments and project or
' repair reminders. Most readers build SQL text against AppSettings.DataAccess, whose GetTableName
' keys choose the database. Where a join chain is built, the text differs for JET and SQL Server.
' The rows are then mapped into the result containers. Every public method follows one pattern: it
' clears the ByRef error text, works inside Try, and only replaces its empty result at the very
' end. A failure therefore yields an empty container plus a message, never a half-filled list.
' Writers use DBNonQuery with named parameters. ProjekteLoeschen and WartungenLoeschen need their
' SELECT to run before their DELETE.
Imports Common.VB.Classes
Imports System.Data.SqlClient
Imports System.Xml
Imports Common.VB.Classes.OutlookHelper
Imports Common.VB.Classes.Reporting
Imports System.Globalization
Imports Common.VB.Classes.ProgressDialog
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace Classes
Public Class DataSource

    ''' <summary>
    ''' Look-ahead day counts. ProjekteLaden adds TageZuschlag, TageAbgabe, TagePrjBeginn and
    ''' TagePrjEnde to today as the upper date bound for Erinnerungsart 2, 3, 5 and 4 respectively.
    ''' Changing a value widens or narrows how early those reminders appear.
    ''' </summary>
    Public Const TageAbgabe As Integer = 2
    ''' <summary>
    ''' Upper bound, in days from today, for a birthday to be listed by GeburtstageLaden. With 5, a
    ''' birthday falling 0 to 5 days ahead in the current year is shown.
    ''' </summary>
    Public Const TageGeburtstag As Integer = 5
    Public Const TagePrjBeginn As Integer = 2
    Public Const TagePrjEnde As Integer = 2
    Public Const TageZuschlag As Integer = 2
    ''' <summary>
    ''' Folder name appended to VelvelorPfadServer plus "IxtaRex\" in NewsletterListLaden; the
    ''' folder is created there if it is missing.
    ''' </summary>
    Public Const NEWSLETTERPATH As String = "Newsletter"

#Region "Abwesenheiten"

    ''' <summary>
    ''' Reads all-day absence entries for the date range from the planning data, one Termin per
    ''' employee row. Entries are grouped by employee name and number. On any other database type,
    ''' or when the table is absent, it returns an empty Termine with no error text.
    ''' </summary>
    Public Function AbwesenheitenLaden(pdatStart As Date, pdatEnde As Date, ByRef prefstrErrMsg As String) As Termine

        ' Stays empty until the loop has finished, so an exception part way through the rows
        ' returns no entries at all rather than a partial list.
        Dim listerg As Termine = New Termine()
        prefstrErrMsg = ""

        Try
            Dim liste As Termine = New Termine()

            Dim _dataAccess = AppSettings.DataAccess

            ' Exit Try skips straight to the return with the empty listerg and an empty message,
            ' so callers cannot tell "no data source" from "no absences".
            If _dataAccess.DBType <> DataAccess.EnumDBType.SQL Then Exit Try
            If Not _dataAccess.GetTableExists("Plan", "Projektdaten") Then Exit Try


            ' Shared fallback image for rows whose own BildPfad is blank or points to a missing
            ' file; it becomes an empty string when the default file is absent too.
            Dim bildPfad As String = AppSettings.InfoCenterStartPath & "worker_64.png"
            If Not IO.File.Exists(bildPfad) Then
                bildPfad = String.Empty
            End If

            Dim strSQL As String

            ' Joins each planning row to the employee master (name, picture) and to the
            ' standard-project table (description). Only rows with PrjNr '99999999' and FM_Index 0
            ' are selected, which is what this code treats as absences.
            strSQL = "SELECT Projektdaten.PrjNr, Projektdaten.Datum, Projektdaten.FM_Index, Projektdaten.Nummer, Projektdaten.Dauer, Projektdaten.Typ, Projektdaten.StdPrjIndex, " &
                "MitarbStamm.Name1, MitarbStamm.Nummer, MitarbStamm.BildPfad, " &
                "ProjekteStandard.Bezeichnung, ProjekteStandard.KurzBezeichnung, ProjekteStandard.StdPrjIndex " &
                "FROM " & _dataAccess.GetTableName("Plan", "Projektdaten") & " AS ProjektDaten " &
                "INNER JOIN " & _dataAccess.GetTableName("SMitarb", "Stammdaten") & " AS MitarbStamm ON Projektdaten.Nummer = MitarbStamm.Nummer " &
                "INNER JOIN " & _dataAccess.GetFullTableName("Plan", "BZP_ProjekteStandard") & " AS ProjekteStandard ON ProjektDaten.StdPrjIndex = ProjekteStandard.StdPrjIndex " &
                "WHERE (ProjektDaten.Datum >= @DatumVon AND ProjektDaten.Datum < @DatumBis) AND (ProjektDaten.PrjNr = '99999999') AND (ProjektDaten.FM_Index = 0) " &
                "ORDER BY Name1"

            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("DatumVon", pdatStart.Date)
            ' The upper bound is exclusive and one day past the end date, so the whole end day is
            ' covered even for timestamps. Example: 2024-03-04 to 2024-03-10 selects Datum >=
            ' 03-04 00:00 and < 03-11 00:00.
            colParameters.Add("DatumBis", pdatEnde.Date.AddDays(1))

            Dim _dbData As DataSet
            _dbData = _dataAccess.DBSelectDS("Plan", strSQL, colParameters)

            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows

                ' Start and end are both set to the row's Datum, so every absence is a single-day
                ' all-day entry; several days appear as several Termin objects.
                Dim objTermin As New Termin() With {.IsAllDayEvent = True}
                objTermin.StartZeit = _dbDataRow("Datum")
                objTermin.EndeZeit = _dbDataRow("Datum")
                objTermin.Bezeichnung = _dbDataRow("Bezeichnung").ToString
                objTermin.GroupName = _dbDataRow("Name1").ToString
                objTermin.GroupIdentifier = _dbDataRow("Nummer").ToString

                Dim bildPfadLokal As String = bildPfad
                ' The row picture wins only if its trimmed text is not empty and the file exists
                ' at that exact path; otherwise the shared fallback from above is used.
                If Not String.IsNullOrEmpty(_dbDataRow("BildPfad").ToString.Trim) AndAlso IO.File.Exists(_dbDataRow("BildPfad").ToString) Then
                    bildPfadLokal = _dbDataRow("BildPfad").ToString
                End If
                objTermin.Bildpfad = bildPfadLokal

                liste.Liste.Add(objTermin)

            Next
            _dbData = Nothing

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

#End Region

#Region "App-Projekte"

    ''' <summary>
    ''' Reads the app projects of the current customer from the web-server database over a direct
    ''' SqlConnection. Each row's XMLContent is parsed into address and contact fields. Without a
    ''' RegKeyCode it returns an empty list and no error.
    ''' </summary>
    Public Function AppProjekteLaden(ByRef prefstrErrMsg As String) As AppProjekte

        Dim listerg As New AppProjekte
        prefstrErrMsg = ""

        Try
            Dim liste As New AppProjekte

            Dim myCon As SqlConnection = Nothing
            ' The empty RegKeyCode check happens before any connection is created, so nothing is
            ' opened or disposed on this path.
            If String.IsNullOrEmpty(AppSettings.RegKeyCode) Then
                Exit Try
            End If

            If IsNothing(myCon) Then myCon = New SqlConnection(AppSettings.ConnectionStringWebServer)

            Dim strSQL As String

            Dim _dbData = New DataSet
            ' Only projects of this customer number with DachAppStatus 'D' are returned. The
            ' customer number is bound as a parameter, not concatenated.
            strSQL = "SELECT * FROM Projekte WHERE KundeNr = @KundeNr AND DachAppStatus = 'D'"
            Dim sqlCom = New SqlCommand(strSQL, myCon)
            ' A missing KundeNrSelreVex becomes an empty string, so the parameter always has a
            ' value.
            sqlCom.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNrSelreVex, String.Empty))

            Dim sqlAdap As New SqlDataAdapter

            ' The inner Try/Finally closes and disposes the connection even when Open or Fill
            ' throws. The exception still reaches the outer Catch, which turns it into the error
            ' text.
            Try
                If myCon.State <> ConnectionState.Open Then myCon.Open()
                sqlAdap.SelectCommand = sqlCom
                sqlAdap.Fill(_dbData)
            Finally
                myCon.Close()
                myCon.Dispose()
            End Try
            myCon = Nothing

            ' Each row yields one AppProjekt: first the plain columns, then any values found in
            ' its XML, which can overwrite them.
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows

                Dim newAppProjekt As New AppProjekt
                ' ProjektNr and Bezeichnung come from the PrjNr and Suchbegriff columns. A
                ' non-empty PROJEKTNR element in the XML later replaces the number.
                newAppProjekt.ProjektNr = _dbDataRow("PrjNr").ToString
                newAppProjekt.Bezeichnung = _dbDataRow("Suchbegriff").ToString

#Disable Warning BC42016 ' Konvertierung von "Object" in "String".
                ' DBNull becomes an empty string before ToString, so Status is never the text of a
                ' DBNull value.
                newAppProjekt.Status = IIf(IsDBNull(_dbDataRow("DachAppStatus")), String.Empty, _dbDataRow("DachAppStatus").ToString).ToString
#Enable Warning BC42016 ' Konvertierung von "Object" in "String".

                Dim strXML As String
#Disable Warning BC42016 ' Konvertierung von "Object" in "String".
                strXML = IIf(IsDBNull(_dbDataRow("XMLContent")), String.Empty, _dbDataRow("XMLContent")).ToString
#Enable Warning BC42016 ' Konvertierung von "Object" in "String".

                ' Ignoring whitespace nodes means the only Text nodes seen are real element
                ' content, so strField still names the element whose value follows.
                Dim reader As New XmlTextReader(New IO.StringReader(strXML)) With {.WhitespaceHandling = WhitespaceHandling.None}

                Dim strField = String.Empty
                Dim strValue = String.Empty
                Dim strText = String.Empty

                ' A flat state machine: each start element remembers its name in strField, and the
                ' next text node is assigned to the matching property. Nesting is not tracked, so
                ' the innermost open element decides the target.
                While reader.Read()
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            strField = reader.Name
                        Case XmlNodeType.Text
                            strValue = reader.Value
                            Select Case True
                                ' Element names match case-insensitively through ToUpper, and
                                ' empty values never overwrite. Example: <Ort>Berlin</Ort> sets
                                ' Ort, while <ort></ort> leaves it unchanged. Unknown elements
                                ' fall to Case Else and are ignored.
                                Case strField.ToUpper = "PROJEKTNR" And strValue <> String.Empty
                                    newAppProjekt.ProjektNr = strValue
                                Case strField.ToUpper = "NAME" And strValue <> String.Empty
                                    newAppProjekt.Name = strValue
                                Case strField.ToUpper = "STRASSE" And strValue <> String.Empty
                                    newAppProjekt.Strasse = strValue
                                Case strField.ToUpper = "PLZ" And strValue <> String.Empty
                                    newAppProjekt.PLZ = strValue
                                Case strField.ToUpper = "ORT" And strValue <> String.Empty
                                    newAppProjekt.Ort = strValue
                                Case strField.ToUpper = "TELEFON" And strValue <> String.Empty
                                    newAppProjekt.Telefon = strValue
                                Case strField.ToUpper = "MOBIL" And strValue <> String.Empty
                                    newAppProjekt.Mobil = strValue
                                Case strField.ToUpper = "BEMERKUNG" And strValue <> String.Empty
                                    newAppProjekt.Bemerkung = strValue
                                Case strField.ToUpper = "BAUSTELLE" And strValue <> String.Empty
                                    newAppProjekt.Baustelle = strValue
                                Case Else

                            End Select
                        Case XmlNodeType.EndElement
                            strText = reader.Value
                    End Select
                End While

                ' Closes the reader for this row before moving on; each row gets a fresh reader
                ' over its own XML string.
                reader.Close()

                liste.Liste.Add(newAppProjekt)

            Next

            _dbData = Nothing

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

#End Region

#Region "Berichte"

    ''' <summary>
    ''' Returns the report files that WinReportHelper finds for the current FirmenNr and the fixed
    ''' key "6001". On failure it logs the error as well as returning it, and the list stays empty.
    ''' </summary>
    Public Function DruckListenLaden(ByRef prefstrErrMsg As String) As DruckListen
        Dim listerg As New DruckListen
        prefstrErrMsg = ""

        Try

            Dim liste As List(Of ReportFile) = WinReportHelper.DruckListenLaden(AppSettings.DataAccess.FirmenNr, "6001")

            Dim erg As New DruckListen
            ' Copies each ReportFile into the DruckListen container one by one, because the
            ' container's own Liste is filled rather than replaced.
            liste.ForEach(Sub(rf) erg.Liste.Add(rf))

            listerg = erg
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Common.VB.Classes.Logging.Logger.WriteEntry(prefstrErrMsg, Diagnostics.TraceEventType.Error)
        End Try

        Return listerg
    End Function

#End Region

#Region "Erinnerungen"

    ''' <summary>
    ''' Loads the due reminders of type 6 for the current user. It combines each reminder with its
    ''' activity or call-list entry and with project or repair header data. Rows that name neither a
    ''' project nor a repair fall back to a customer lookup through KundendatenFuellen.
    ''' </summary>
    Public Function ErinnerungenLaden(ByRef prefstrErrMsg As String) As Erinnerungen

        Dim listerg As New Erinnerungen
        prefstrErrMsg = ""

        Try
            Dim liste As New Erinnerungen
            Dim _dataAccess = AppSettings.DataAccess

            'erst einmal die Abfrage  zusammenbasteln
            Dim strSQL As String = "SELECT Erinn.*, "
            ' Columns from the joined tables get prefixed aliases (Tat, Tel, Rep), so the row loop
            ' can read same-named columns like Titel, KundenNr or Endwert from different tables
            ' without collisions.
            strSQL = strSQL & "Tat.Titel As TatTitel, Tat.KundenNr As TatKundenNr, Tat.KundenArt As TatKundenArt, Tat.Tätigkeit As TatTätigkeit, "
            strSQL = strSQL & "Tel.Titel As TelTitel, Tel.KundenNr As TelKundenNr, Tel.KundenArt As TelKundenArt, Tel.Notiz As TelNotiz, "
            strSQL = strSQL & "PVormaske.PrjNr, PVormaske.PrjSuchbegriff, PVormaske.Endwert, "
            strSQL = strSQL & "PVormaske.Bestellzeichen, PVormaske.Sachbearbeiter, "
            strSQL = strSQL & "PVormaske.HNr, PVormaske.HAnrede, PVormaske.HName1, "
            strSQL = strSQL & "PVormaske.HStraße, PVormaske.HNKZ, PVormaske.HPLZ, PVormaske.HOrt, "
            strSQL = strSQL & "PVormaske.HTelefon, PVormaske.HFax, PVormaske.HMobil, "
            strSQL = strSQL & "PErg.Soll_StdProjekt, "
            strSQL = strSQL & "RVormaske.RepNr, RVormaske.RepSuchbegriff, RVormaske.Endwert AS RepEndwert, "
            strSQL = strSQL & "RVormaske.Bestellzeichen AS RepBestellzeichen, RVormaske.Sachbearbeiter AS RepSachbearbeiter, "
            strSQL = strSQL & "RVormaske.HNr AS Nr, RVormaske.HAnrede AS Anrede, RVormaske.HName1 AS Name1, "
            strSQL = strSQL & "RVormaske.HStraße AS Straße,  RVormaske.HPLZ AS PLZ, RVormaske.HOrt AS Ort, "
            strSQL = strSQL & "RVormaske.HTelefon AS Telefon, RVormaske.HFax AS Fax "
            strSQL = strSQL & "FROM "
            ' JET needs nested parentheses when several joins are chained. Four opening brackets
            ' are added here, and one is closed after each of the first four joins; the fifth join
            ' needs none.
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & "((((" '4
            End If
            strSQL = strSQL & _dataAccess.GetTableName("Tat", "Erinnerungen") & " As Erinn "
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetTableName("Tat", "Tätigkeiten") & " As Tat "
            strSQL = strSQL & "ON Erinn.RecNrTaetigkeiten=Tat.RecordNr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetTableName("Tat", "Anrufliste") & " As Tel "
            strSQL = strSQL & "ON Erinn.AnruflisteGUID=Tel.AnruflisteGUID "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetFullTableName("Projek", "Vormaske") & " As PVormaske "
            strSQL = strSQL & "ON Erinn.ProjektNr=PVormaske.prjnr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetFullTableName("Projek", "Projektergebnis") & " As PErg "
            strSQL = strSQL & "ON PVormaske.PrjNr=PErg.PrjNr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetFullTableName("Repara", "Vormaske") & " As RVormaske "
            strSQL = strSQL & "ON Erinn.ProjektNr=RVormaske.Repnr "
            ' Matches reminders left unassigned (NULL or empty Mitarbeiter) as well as those
            ' assigned to the logged-in user, and only those dated today or earlier.
            strSQL = strSQL & "WHERE Erinnerungsart=6 AND (Erinn.Mitarbeiter IS NULL Or Erinn.Mitarbeiter='' Or Erinn.Mitarbeiter = @Mitarbeiter) "
            strSQL = strSQL & "AND Erinn.Datum <= @TagHeute"
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("Mitarbeiter", AppSettings.WDUserName)
            colParameters.Add("TagHeute", DateTime.Today)

            Dim _dbData As DataSet
            _dbData = _dataAccess.DBSelectDS("Tat", strSQL, colParameters)

            'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                Dim newErinn As New Erinnerung
                ' A blank Datum leaves the Erinnerung default in place. A value that
                ' DataAccess.CDate cannot turn into a date becomes 1900-01-01 through the If
                ' fallback.
                If _dbDataRow("Datum").ToString.Length > 0 Then
                    newErinn.Datum = If(DataAccess.CDate(_dbDataRow("Datum")), New Date(1900, 1, 1))
                End If
                ' A call-list link takes priority over an activity link. Only if AnruflisteGUID is
                ' empty and RecNrTaetigkeiten is above zero are the activity text and title used.
                ' With neither, both stay unset.
                If Not String.IsNullOrEmpty(DataAccess.CStr(_dbDataRow("AnruflisteGUID"))) Then
                    newErinn.Taetigkeit = DataAccess.CStr(_dbDataRow("TelNotiz"))
                    newErinn.Titel = DataAccess.CStr(_dbDataRow("TelTitel"))
                ElseIf DataAccess.CInt(_dbDataRow("RecNrTaetigkeiten")) > 0 Then
                    newErinn.Taetigkeit = DataAccess.CStr(_dbDataRow("TatTätigkeit"))
                    newErinn.Titel = DataAccess.CStr(_dbDataRow("TatTitel"))
                End If
                newErinn.ProjektNr = DataAccess.CStr(_dbDataRow("ProjektNr"))
                newErinn.TatNr = DataAccess.CLng(_dbDataRow("TatNr"))
                newErinn.Mitarbeiter = DataAccess.CStr(_dbDataRow("Mitarbeiter"))
                newErinn.Reparatur = DataAccess.CBool(_dbDataRow("Reparatur"))

                'und jetzt noch den Projekt-Teil eines Erinnerungssatzes abarbeiten
                newErinn.ErinnerungProjekt = New Projekt
                ' SetErinnerungsart receives the raw numeric type from the row (always 6 here
                ' because of the WHERE clause).
                newErinn.ErinnerungProjekt.SetErinnerungsart(DataAccess.CInt(_dbDataRow("Erinnerungsart")))

                ' The Reparatur flag decides which joined header is read. A project needs a PrjNr
                ' from the project join and Reparatur false; a repair needs a RepNr and Reparatur
                ' true. Any other combination uses the customer fallback below.
                If _dbDataRow("PrjNr").ToString.Length > 0 And DataAccess.CBool(_dbDataRow("Reparatur")) = False Then
                    'Projekt
                    newErinn.ErinnerungProjekt.Kennzeichen = Projekt.PrjKennzeichen.Projekt
                    newErinn.ErinnerungProjekt.PrjNr = _dbDataRow("PrjNr").ToString
                    If _dbDataRow("Soll_StdProjekt").ToString.Length > 0 Then
                        newErinn.ErinnerungProjekt.Projektstunden = DataAccess.CDbl(_dbDataRow("Soll_StdProjekt"))
                    End If
                    newErinn.ErinnerungProjekt.PrjSuchbegriff = _dbDataRow("PrjSuchbegriff").ToString
                    newErinn.ErinnerungProjekt.PrjKunde = New Kunde(_dbDataRow("HNr").ToString, _dbDataRow("HName1").ToString, "",
                                                                    _dbDataRow("HStrasse").ToString, _dbDataRow("HPLZ").ToString, _dbDataRow("HOrt").ToString, _dbDataRow("HTelefon").ToString, "", _dbDataRow("HMobil").ToString)
                    If _dbDataRow("Endwert").ToString.Length > 0 Then
                        newErinn.ErinnerungProjekt.PrjAngebotssumme = DataAccess.CDbl(_dbDataRow("Endwert"))
                    End If
                    newErinn.ErinnerungProjekt.PrjSachbearbeiter = _dbDataRow("Sachbearbeiter").ToString
                    newErinn.ErinnerungProjekt.PrjBestellzeichen = _dbDataRow("Bestellzeichen").ToString
                ElseIf _dbDataRow("RepNr").ToString.Length > 0 And DataAccess.CBool(_dbDataRow("Reparatur")) = True Then
                    'Reparatur
                    newErinn.ErinnerungProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur
                    ' In the repair branch the customer comes from the RVormaske aliases (Nr,
                    ' Name1, Strasse and so on), and no mobile number is passed to Kunde.
                    newErinn.ErinnerungProjekt.PrjNr = _dbDataRow("RepNr").ToString
                    newErinn.ErinnerungProjekt.PrjSuchbegriff = _dbDataRow("RepSuchbegriff").ToString
                    newErinn.ErinnerungProjekt.PrjKunde = New Kunde(_dbDataRow("Nr").ToString, _dbDataRow("Name1").ToString, "",
                                                                    _dbDataRow("Strasse").ToString, _dbDataRow("PLZ").ToString, _dbDataRow("Ort").ToString, _dbDataRow("Telefon").ToString, "", "")
                    If _dbDataRow("RepEndwert").ToString.Length > 0 Then
                        newErinn.ErinnerungProjekt.PrjAngebotssumme = DataAccess.CDbl(_dbDataRow("RepEndwert"))
                    End If
                    newErinn.ErinnerungProjekt.PrjSachbearbeiter = _dbDataRow("RepSachbearbeiter").ToString
                    newErinn.ErinnerungProjekt.PrjBestellzeichen = _dbDataRow("RepBestellzeichen").ToString
                Else

                    '========================= Kundennummer und Kundenart holen
                    newErinn.ErinnerungProjekt.PrjKunde = New Kunde
                    ' The fallback draws customer number and kind from the same source that
                    ' provided the text above: first the call list, then the activity. With
                    ' neither, both stay empty, and KundendatenFuellen then sets Art to "" and
                    ' stops.
                    Dim strKundeNr As String = ""
                    Dim strKundeArt As String = ""
                    If Not String.IsNullOrEmpty(DataAccess.CStr(_dbDataRow("AnruflisteGUID"))) Then
                        strKundeNr = DataAccess.CStr(_dbDataRow("TelKundenNr"))
                        strKundeArt = DataAccess.CStr(_dbDataRow("TelKundenArt"))
                    ElseIf DataAccess.CInt(_dbDataRow("RecNrTaetigkeiten")) > 0 Then
                        strKundeNr = DataAccess.CStr(_dbDataRow("TatKundenNr"))
                        strKundeArt = DataAccess.CStr(_dbDataRow("TatKundenArt"))
                    End If
                    'es gab nicht ProjektNr oder RepNr aufgrund derer die Adresse ermittelt werden konnte
                    KundendatenFuellen(newErinn.ErinnerungProjekt.PrjKunde, strKundeNr, strKundeArt)

                End If

                'Jetzt noch den Erinnerungssatz in die Liste hinzufügen
                liste.Liste.Add(newErinn)
            Next
            _dbData = Nothing

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

    ''' <summary>
    ''' Deletes type 6 reminders, optionally limited by an inclusive date range and an employee.
    ''' Each argument only adds its condition when present, so passing Nothing for all three deletes
    ''' every type 6 reminder.
    ''' </summary>
    Public Sub ErinnerungenLoeschen(pdatDatumVon As Date?, pdatDatumBis As Date?, pstrMitarbeiter As String, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim colParameters As New Dictionary(Of String, Object)
            ' The WHERE text starts with a fixed condition, so every optional clause can simply be
            ' appended with AND.
            Dim strDeleteSQL As String = " WHERE Erinnerungsart = 6"
            If pdatDatumVon.HasValue Then
                strDeleteSQL = strDeleteSQL & " AND [Datum] >= @DatumVon"
                colParameters.Add("DatumVon", pdatDatumVon.Value)
            End If
            If pdatDatumBis.HasValue Then
                strDeleteSQL = strDeleteSQL & " AND [Datum] <= @DatumBis"
                colParameters.Add("DatumBis", pdatDatumBis.Value)
            End If
            ' Nothing means no employee filter. An empty string matches rows whose Mitarbeiter is
            ' '' or NULL. Any other name matches that name exactly. Example: "" yields "AND
            ' (Mitarbeiter = @Mitarbeiter OR Mitarbeiter IS NULL)".
            If Not IsNothing(pstrMitarbeiter) Then
                strDeleteSQL = strDeleteSQL & " AND (Mitarbeiter = @Mitarbeiter" & If(String.IsNullOrEmpty(pstrMitarbeiter), " OR Mitarbeiter IS NULL)", ")")
                colParameters.Add("Mitarbeiter", pstrMitarbeiter)
            End If
            ' The table name is resolved through the data-access layer, so the same statement
            ' works for both JET and SQL Server storage.
            Dim strSQL As String = "DELETE FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") & strDeleteSQL
            _dataAccess.DBNonQuery("Tat", strSQL, colParameters)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes exactly the reminder with the given TatNr; other fields of pErinn are not used.
    ''' </summary>
    Public Sub ErinnerungLoeschen(pErinn As Erinnerung, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim strSQL As String = "DELETE FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") & " WHERE TatNr=@TatNr"
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("TatNr", pErinn.TatNr)
            _dataAccess.DBNonQuery("Tat", strSQL, colParameters)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Moves a single reminder, identified by TatNr, to a new date. ErinnerungenLaden shows it only
    ''' once that date is today or earlier.
    ''' </summary>
    Public Sub ErinnerungVerschieben(pErinn As Erinnerung, pDatum As Date, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim strSQL As String = "UPDATE " & _dataAccess.GetTableName("Tat", "Erinnerungen") & " SET Datum=@Datum WHERE TatNr=@TatNr"
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("Datum", pDatum)
            colParameters.Add("TatNr", pErinn.TatNr)
            _dataAccess.DBNonQuery("Tat", strSQL, colParameters)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

#End Region

#Region "Firmen-Adresse"

    ''' <summary>
    ''' Loads the company address through FirmenAdresseRepository. It returns Nothing whenever the
    ''' repository reports an error text or an exception occurs, so callers must check for Nothing
    ''' as well as the message.
    ''' </summary>
    Public Function FirmenAdresseLaden(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.FirmenAdresse
        prefstrErrMsg = ""

        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim _adresseRepo As New FirmenAdresseRepository(_dataAccess)
            Dim dbFirmAdress = _adresseRepo.Get(prefstrErrMsg)
            ' The repository signals failure through the shared ByRef message rather than an
            ' exception; any non-empty text discards the result.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

            Return dbFirmAdress

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Return Nothing
        End Try

    End Function

#End Region

#Region "Geburtstage"

    ''' <summary>
    ''' Collects upcoming birthdays in two passes. The first covers contact persons in five address
    ''' tables, each tagged with a kind letter. The second covers active employees, but only when
    ''' the user's Passwd row grants access to employee views.
    ''' </summary>
    Public Function GeburtstageLaden(ByRef prefstrErrMsg As String) As Geburtstage

        Dim listerg As New Geburtstage
        prefstrErrMsg = ""

        Try
            Dim liste As New Geburtstage
            Dim _dataAccess = AppSettings.DataAccess

            '----Kunden
            'erst einmal die Abfrage  zusammenbasteln
            Dim colParameters As New Dictionary(Of String, Object)
            Dim strSQL As String = ""
            ' Index i chooses the address table here and, in the row loop below, the matching
            ' Kunde.Art letter: 0 SKunde "K", 1 SInter "I", 2 SArchi "A", 3 SLiefe "L", 4 SAdres
            ' "S". Both Select blocks must be kept in step.
            For i As Integer = 0 To 4
                Dim strAdressTable As String = ""
                Select Case i
                    Case 0
                        strAdressTable = "SKunde"
                    Case 1
                        strAdressTable = "SInter"
                    Case 2
                        strAdressTable = "SArchi"
                    Case 3
                        strAdressTable = "SLiefe"
                    Case 4
                        strAdressTable = "SAdres"
                End Select

                ' The same parameter dictionary is reused for every table, so it is cleared first
                ' to avoid duplicate-key errors on Add.
                colParameters.Clear()

                strSQL = "SELECT Ansprech.*, "
                strSQL = strSQL & "adr.AdressAnrede, adr.Name1 AS AdrName1, adr.Name2 AS AdrName2, adr.Name3 AS AdrName3, adr.Name4 AS AdrName4, "
                strSQL = strSQL & "adr.Straße AS AdrStrasse, " '@aDresse hat ein Umlaut-Problem
                strSQL = strSQL & "adr.PLZ1 As AdrPLZ1, adr.Ort As AdrOrt, "
                strSQL = strSQL & "adr.Telefon1 As AdrTelefon1, adr.Telefon2 As AdrTelefon2, "
                strSQL = strSQL & "adr.Mobil1 As AdrMobil1 "
                strSQL = strSQL & "FROM " & _dataAccess.GetTableName(strAdressTable, "Ansprechpartner") & " As Ansprech "
                strSQL = strSQL & "INNER JOIN " & _dataAccess.GetTableName(strAdressTable, "Adressen") & " As Adr "
                strSQL = strSQL & " ON Ansprech.KundenNr=adr.KundenNr "
                strSQL = strSQL & "WHERE NOT Geburtstag IS NULL AND "
                ' Shifts the birth date into the current year and counts the days from now to that
                ' date. The row is kept when the count is between 0 and TageGeburtstag. Example:
                ' born 1980-03-10, today 2024-03-08: year difference 44, shifted to 2024-03-10, 2
                ' days ahead, so it is listed.
                If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                    strSQL = strSQL & "DATEDIFF('d', NOW, IIF(NOT Geburtstag IS NULL, DATEADD('yyyy', DATEDIFF('yyyy', Geburtstag, NOW), Geburtstag), @KeinGeburtstag1)) >= 0 AND "
                    strSQL = strSQL & "DATEDIFF('d', NOW, IIF(NOT Geburtstag IS NULL, DATEADD('yyyy', DATEDIFF('yyyy',Geburtstag, NOW),Geburtstag), @KeinGeburtstag2)) <= @TageGeburtstag"

                    colParameters.Add("KeinGeburtstag1", New Date(1900, 1, 1))
                    colParameters.Add("KeinGeburtstag2", New Date(1900, 1, 1))
                    colParameters.Add("TageGeburtstag", TageGeburtstag)
                ElseIf _dataAccess.DBType = DataAccess.EnumDBType.SQL Then
                    ' SQL Server uses DATEDIFF and DATEADD with GETDATE, so only TageGeburtstag
                    ' has to be bound here.
                    strSQL = strSQL & "DATEDIFF(DD, GETDATE(), DateAdd(Year, DateDiff(Year, Geburtstag, GETDATE()), Geburtstag)) >= 0 AND "
                    strSQL = strSQL & "DATEDIFF(DD, GETDATE(), DATEADD(YEAR, DATEDIFF(year,Geburtstag,GETDATE()),Geburtstag)) <= @TageGeburtstag"
                    colParameters.Add("TageGeburtstag", TageGeburtstag)
                End If

                Dim _dbData As DataSet
                _dbData = _dataAccess.DBSelectDS(strAdressTable, strSQL, colParameters)

                'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
                For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                    Dim newGeburtstag As New Geburtstag
                    newGeburtstag.Kunde = New Kunde(DataAccess.CStr(_dbDataRow("KundenNr")),
                                                    DataAccess.CStr(_dbDataRow("AdrName1")),
                                                    DataAccess.CStr(_dbDataRow("AdrName2")),
                                                    DataAccess.CStr(_dbDataRow("AdrStrasse")),
                                                    DataAccess.CStr(_dbDataRow("AdrPLZ1")),
                                                    DataAccess.CStr(_dbDataRow("AdrOrt")),
                                                    DataAccess.CStr(_dbDataRow("AdrTelefon1")),
                                                    DataAccess.CStr(_dbDataRow("AdrTelefon2")),
                                                    DataAccess.CStr(_dbDataRow("AdrMobil1")))
                    ' A line break is appended after the contact name; employee names in the
                    ' second pass get none.
                    newGeburtstag.Name = DataAccess.CStr(_dbDataRow("Name")) & vbCrLf
                    Select Case i
                        Case 0
                            newGeburtstag.Kunde.Art = "K"
                        Case 1
                            newGeburtstag.Kunde.Art = "I"
                        Case 2
                            newGeburtstag.Kunde.Art = "A"
                        Case 3
                            newGeburtstag.Kunde.Art = "L"
                        Case 4
                            newGeburtstag.Kunde.Art = "S"
                    End Select
                    ' Contacts have no picture column, so every entry gets the default image when
                    ' that file exists; otherwise Bildpfad keeps its default.
                    Dim bildPfad As String = AppSettings.InfoCenterStartPath & "worker_64.png"
                    If IO.File.Exists(bildPfad) Then
                        newGeburtstag.Bildpfad = bildPfad
                    End If

                    If _dbDataRow("Geburtstag").ToString.Length > 0 Then
                        newGeburtstag.Datum = If(DataAccess.CDate(_dbDataRow("Geburtstag")), New Date(1900, 1, 1))
                    End If
                    ' Notiz combines Erreichbar and Notizen on two lines when both are filled, and
                    ' holds Notizen alone when Erreichbar is empty.
                    If _dbDataRow("Erreichbar").ToString.Length > 0 Then
                        newGeburtstag.Notiz = DataAccess.CStr(_dbDataRow("Erreichbar"))
                        If _dbDataRow("Notizen").ToString.Length > 0 Then
                            newGeburtstag.Notiz = newGeburtstag.Notiz & vbCrLf & DataAccess.CStr(_dbDataRow("Notizen"))
                        End If
                    Else
                        newGeburtstag.Notiz = DataAccess.CStr(_dbDataRow("Notizen"))
                    End If
                    newGeburtstag.Ort = DataAccess.CStr(_dbDataRow("Ort"))
                    newGeburtstag.PLZ = DataAccess.CStr(_dbDataRow("PLZ"))
                    newGeburtstag.Strasse = DataAccess.CStr(_dbDataRow("Straße"))
                    newGeburtstag.Telefon = DataAccess.CStr(_dbDataRow("Telefon"))
                    newGeburtstag.Mobil = DataAccess.CStr(_dbDataRow("Autotelefon"))
                    newGeburtstag.Mail = DataAccess.CStr(_dbDataRow("EMail"))
                    'Jetzt noch den Geburtstag in die Liste hinzufügen
                    liste.Liste.Add(newGeburtstag)

                Next
                _dbData = Nothing
            Next

            '----Mitarbeiter
            'Zugriff auf Mitarbeiter-Auiswertungen überprüfen
            Dim blnZugriff As Boolean
            ' Access is granted if AufrufMitarbeiter is true; only when it is false is
            ' AufrufMitarbeiterEinsehen checked as a second chance.
            strSQL = "Select AufrufMitarbeiter FROM " & _dataAccess.GetTableName("Velvelor", "Passwd") & " WHERE Nummer=@PersonenID"
            colParameters.Clear()
            colParameters.Add("PersonenID", AppSettings.UserNr)
            blnZugriff = DataAccess.CBool(_dataAccess.DBScalar("Velvelor", strSQL, colParameters))
            If blnZugriff = False Then
                strSQL = "Select AufrufMitarbeiterEinsehen FROM " & _dataAccess.GetTableName("Velvelor", "Passwd") & " Passwd WHERE Nummer=@PersonenID"
                colParameters.Clear()
                colParameters.Add("PersonenID", AppSettings.UserNr)
                blnZugriff = DataAccess.CBool(_dataAccess.DBScalar("Velvelor", strSQL, colParameters))
            End If

            ' Without access the employee pass is skipped silently and only the contact birthdays
            ' are returned.
            If blnZugriff Then

                colParameters.Clear()
                'erst einmal die Abfrage  zusammenbasteln
                strSQL = "SELECT * "
                strSQL = strSQL & "FROM " & _dataAccess.GetTableName("SMitarb", "Stammdaten") & " "
                strSQL = strSQL & "WHERE NOT Geburtstag IS NULL AND "
                If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                    strSQL = strSQL & "DATEDIFF('d', NOW, IIF(NOT Geburtstag IS NULL, DATEADD('yyyy', DATEDIFF('yyyy', Geburtstag, NOW), Geburtstag), @KeinGeburtstag1)) >= 0 AND "
                    strSQL = strSQL & "DATEDIFF('d', NOW, IIF(NOT Geburtstag IS NULL, DATEADD('yyyy', DATEDIFF('yyyy',Geburtstag, NOW),Geburtstag), @KeinGeburtstag2)) <= @TageGeburtstag"
                    ' Only employees with an entry date and no exit date before today are
                    ' included. JET compares with DATE(), which has no time part.
                    strSQL = strSQL & " AND (DatumAustritt IS NULL OR DatumAustritt >= DATE()) AND NOT DatumEintritt IS NULL"

                    colParameters.Add("KeinGeburtstag1", New Date(1900, 1, 1))
                    colParameters.Add("KeinGeburtstag2", New Date(1900, 1, 1))
                    colParameters.Add("TageGeburtstag", TageGeburtstag)
                ElseIf _dataAccess.DBType = DataAccess.EnumDBType.SQL Then
                    strSQL = strSQL & "DATEDIFF(DD, GETDATE(), DateAdd(Year, DateDiff(Year, Geburtstag, GETDATE()), Geburtstag)) >= 0 AND "
                    strSQL = strSQL & "DATEDIFF(DD, GETDATE(), DATEADD(YEAR, DATEDIFF(year,Geburtstag,GETDATE()),Geburtstag)) <= @TageGeburtstag"
                    ' DATEADD(dd, 0, DATEDIFF(dd, 0, GETDATE())) is today at midnight, so an exit
                    ' dated today still counts as active.
                    strSQL = strSQL & " AND (DatumAustritt IS NULL OR DatumAustritt >=  DATEADD(dd, 0, DATEDIFF(dd, 0, GETDATE())))"
                    strSQL = strSQL & " AND NOT DatumEintritt IS NULL"
                    colParameters.Add("TageGeburtstag", TageGeburtstag)
                End If

                Dim _dbData As DataSet
                _dbData = _dataAccess.DBSelectDS("SMitarb", strSQL, colParameters)

                'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
                For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                    Dim newGeburtstag As New Geburtstag
                    If _dbDataRow("Geburtstag").ToString.Length > 0 Then
                        newGeburtstag.Datum = If(DataAccess.CDate(_dbDataRow("Geburtstag")), New Date(1900, 1, 1))
                    End If
                    newGeburtstag.Name = DataAccess.CStr(_dbDataRow("Name1"))
                    newGeburtstag.Notiz = DataAccess.CStr(_dbDataRow("NotizenAdresse"))
                    newGeburtstag.Ort = DataAccess.CStr(_dbDataRow("Ort"))
                    newGeburtstag.PLZ = DataAccess.CStr(_dbDataRow("PLZ1"))
                    newGeburtstag.Strasse = DataAccess.CStr(_dbDataRow("Straße"))
                    ' Phone, mobile and mail each join their first and second value as "a, b" when
                    ' both exist, and otherwise take whichever one is filled.
                    If _dbDataRow("Telefon1").ToString.Length > 0 Then
                        newGeburtstag.Telefon = DataAccess.CStr(_dbDataRow("Telefon1"))
                        If _dbDataRow("Telefon2").ToString.Length > 0 Then
                            newGeburtstag.Telefon = newGeburtstag.Telefon & ", " & DataAccess.CStr(_dbDataRow("Telefon2"))
                        End If
                    Else
                        newGeburtstag.Telefon = DataAccess.CStr(_dbDataRow("Telefon2"))
                    End If
                    If _dbDataRow("Mobil1").ToString.Length > 0 Then
                        newGeburtstag.Mobil = DataAccess.CStr(_dbDataRow("Mobil1"))
                        If _dbDataRow("Mobil2").ToString.Length > 0 Then
                            newGeburtstag.Mobil = newGeburtstag.Mobil & ", " & DataAccess.CStr(_dbDataRow("Mobil2"))
                        End If
                    ElseIf _dbDataRow("Mobil2").ToString.Length > 0 Then
                        newGeburtstag.Mobil = DataAccess.CStr(_dbDataRow("Mobil2"))
                    End If
                    If _dbDataRow("eMail1").ToString.Length > 0 Then
                        newGeburtstag.Mail = DataAccess.CStr(_dbDataRow("eMail1"))
                        If _dbDataRow("eMail2").ToString.Length > 0 Then
                            newGeburtstag.Mail = newGeburtstag.Mail & ", " & DataAccess.CStr(_dbDataRow("eMail2"))
                        End If
                    ElseIf _dbDataRow("eMail2").ToString.Length > 0 Then
                        newGeburtstag.Mail = DataAccess.CStr(_dbDataRow("eMail2"))
                    End If
                    ' The employee's own picture is used when that file exists. Otherwise the
                    ' default image replaces it if present; failing both, the raw column value
                    ' stays.
                    newGeburtstag.Bildpfad = DataAccess.CStr(_dbDataRow("Bildpfad")) & ""
                    If IsNothing(newGeburtstag.Bildpfad) Or Not IO.File.Exists(newGeburtstag.Bildpfad) Then
                        Dim bildPfad As String = AppSettings.InfoCenterStartPath & "worker_64.png"
                        If IO.File.Exists(bildPfad) Then
                            newGeburtstag.Bildpfad = bildPfad
                        End If
                    End If

                    ' Employee entries carry only the personnel number in Kunde, with kind "M";
                    ' the address fields are left empty.
                    newGeburtstag.Kunde = New Kunde(DataAccess.CStr(_dbDataRow("Nummer")) & "", "", "", "", "", "", "", "", "")
                    newGeburtstag.Kunde.Art = "M"
                    'Jetzt noch den Geburtstag in die Liste hinzufügen
                    liste.Liste.Add(newGeburtstag)


                Next
                _dbData = Nothing
            End If

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

    ''' <summary>
    ''' Fetches the weather forecast for the company's postcode and country code through the weather
    ''' service. The error text travels in a Ref(Of String) because Async methods cannot take ByRef
    ''' parameters.
    ''' </summary>
    Public Async Function WetterLadenAsync(pRefErrMsg As Ref(Of String)) As Task(Of WetterInfos)
        pRefErrMsg.Value = ""
        Try
            Dim liste As New WetterInfos

            'Hole die PLZ aus der Firmen-Tabelle
            Dim _dataAccess = AppSettings.DataAccess

            ' DBScalar returns the first column of the first row, so with several company address
            ' rows only the first postcode and country code are used.
            Dim strSql As String = "Select PLZ FROM " & _dataAccess.GetTableName("FIRMEN", "Adressen")
            Dim firmenPLZ = DataAccess.CStr(_dataAccess.DBScalar("FIRMEN", strSql, Nothing))

            strSql = "Select NKZ FROM " & _dataAccess.GetTableName("FIRMEN", "Adressen")
            Dim NKZ = DataAccess.CStr(_dataAccess.DBScalar("FIRMEN", strSql, Nothing))

            ' A missing country code falls back to "D" before the service call.
            If String.IsNullOrEmpty(NKZ) Then NKZ = "D"

            ' Without a postcode no request is made: a warning is logged and an empty WetterInfos
            ' is returned with no error text.
            If Not String.IsNullOrEmpty(firmenPLZ) Then
                Dim weatherForecastList = Await AppSettings.WeatherService.GetWeatherForecastAsync(firmenPLZ, NKZ)
                weatherForecastList.ForEach(Sub(wi) liste.Liste.Add(New WetterInfo(wi)))
            Else
                Logging.Logger.WriteEntry("keine PLZ in den Firmendaten angegeben!", Diagnostics.TraceEventType.Warning)
            End If
            Return liste
        Catch ex As Exception
            pRefErrMsg.Value = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Return New WetterInfos
        End Try
    End Function

#End Region

#Region "Für eine neue Buchung zu Mandantenstammdaten"

    ''' <summary>
    ''' Builds the greeting header data: tenant name, a display-ready user name, the company
    ''' postcode and country code, and a greeting chosen by the current hour.
    ''' </summary>
    Public Function GeneralDataLaden(ByRef prefstrErrMsg As String) As GeneralData

        Dim data As New GeneralData
        prefstrErrMsg = ""

        Try
            Dim generaldata As New GeneralData

            Dim _dataAccess = AppSettings.DataAccess
            'hole den Firmennamen (Mandant) aus der Velvelor-DB
            Dim strSQL As String = ""
            Dim colParameters As New Dictionary(Of String, Object)
            ' The tenant name is the FirmenName of the Firma row whose RecordNr equals the current
            ' FirmenNr.
            strSQL = "Select FirmenName FROM " & _dataAccess.GetTableName("Velvelor", "Firma") & " WHERE RecordNr=@RecordNr"

            colParameters.Clear()
            colParameters.Add("RecordNr", _dataAccess.FirmenNr)
            generaldata.Mandant = DataAccess.CStr(_dataAccess.DBScalar("Velvelor", strSQL, colParameters))


            'hole den Usernamen aus der VelvelorDB --> muss exakt geschrieben werden
            generaldata.Username = AppSettings.WDUserDisplayName
            ' The comparison ignores case, so "Allgemein" gives an empty name. Every other name
            ' gets a leading space, for example "Meyer" becomes " Meyer".
            If generaldata.Username.ToUpper = "ALLGEMEIN" Then 'Velvelor-User , wie Administrator, fängt die Bez mit einem Zwichenraum------> prüfe VorZwischr-Raum und passe neu an
                generaldata.Username = ""
            Else
                generaldata.Username = " " & generaldata.Username
            End If


            'PLZ der Firmendaten
            strSQL = "Select PLZ, NKZ FROM " & _dataAccess.GetTableName("FIRMEN", "Adressen")
            ' PLZ and NKZ are read with two separate scalar queries against the first company
            ' address row.
            generaldata.PLZ = DataAccess.CStr(_dataAccess.DBScalar("FIRMEN", "Select PLZ FROM " & _dataAccess.GetTableName("FIRMEN", "Adressen"), Nothing))
            generaldata.NKZ = DataAccess.CStr(_dataAccess.DBScalar("FIRMEN", "Select NKZ FROM " & _dataAccess.GetTableName("FIRMEN", "Adressen"), Nothing))

            ' Select Case True takes the first matching hour range: 4 to 10 gives "Guten Morgen",
            ' 18 to 23 gives "Guten Abend", and 0 to 3 and 11 to 17 give "Guten Tag". Now is read
            ' anew in each case.
            Select Case True
                Case Now.Hour >= 4 And Now.Hour < 11
                    generaldata.Greeting = "Guten Morgen"
                Case Now.Hour > 17
                    generaldata.Greeting = "Guten Abend"
                Case Else
                    generaldata.Greeting = "Guten Tag"
            End Select

            data = generaldata
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return data

    End Function

#End Region

#Region "Kundeninformationen für Photoapp und Export Codex-Kunden"

    ''' <summary>
    ''' Returns the document-management entries created in the date range for the current company.
    ''' These come either from source PhotoApp, or from PhotoAppSynchro under one fixed main
    ''' category. Exceptions are not caught here.
    ''' </summary>
    Public Function CalvarioAppProBilderLaden(pdatErstellDatumVon As Date, pdatErstellDatumBis As Date) As List(Of Dokumentenmanagement.API.Dokument)

        ' The {0} to {5} placeholders are filled in order by the arguments passed to
        ' GetDokumenteBySQL below: company, the two source names, the category GUID and the two
        ' date bounds.
        Dim strSQL As String = "FirmenNr = {0} AND " &
            "(DatenQuelle = {1} OR (DatenQuelle = {2} AND HauptkategorieGUID={3})) AND " &
            "ErstelltAm >= {4} AND ErstelltAm < {5}"

        ' The upper bound is the day after the end date and compared with <, so documents from any
        ' time on the end day are included.
        Return AppSettings.DokuMan.GetDokumenteBySQL(strSQL, False, False, AppSettings.DataAccess.FirmenNr, "PhotoApp", "PhotoAppSynchro", "19164660-b828-4989-8e75-0acffad83b8b", pdatErstellDatumVon.Date, pdatErstellDatumBis.Date.AddDays(1))

    End Function

    ''' <summary>
    ''' Reads only the Kunde property of the transmit settings. It returns an empty string on any
    ''' error, either reported or thrown.
    ''' </summary>
    Public Function GetCodexKundenNr(ByRef prefstrErrMsg As String) As String
        prefstrErrMsg = ""
        Try
            Dim velvelorTransmitRepo As New VelvelorTransmitRepository(AppSettings.DataAccess)
            ' PropertiesFilter is filled before Get, so the repository is asked for just this one
            ' property.
            velvelorTransmitRepo.PropertiesFilter.Add("Kunde")
            Dim velvelorTransmit = velvelorTransmitRepo.Get(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty

            Return velvelorTransmit.Kunde

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetCodexKundenNr, but the filter asks only for GUID.
    ''' </summary>
    Public Function GetCodexKundenGUID(ByRef prefstrErrMsg As String) As String
        prefstrErrMsg = ""
        Try
            Dim velvelorTransmitRepo As New VelvelorTransmitRepository(AppSettings.DataAccess)
            velvelorTransmitRepo.PropertiesFilter.Add("GUID")
            Dim velvelorTransmit = velvelorTransmitRepo.Get(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return String.Empty

            Return velvelorTransmit.GUID

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Return String.Empty
        End Try
    End Function

#End Region

#Region "Importierte Bilder"

    ''' <summary>
    ''' Lists photos imported during the last 30 days, newest first. It resolves each file name to a
    ''' full path and blanks names whose file no longer exists.
    ''' </summary>
    Public Function ImportBilderLaden(ByRef prefstrErrMsg As String) As ImportBilder

        Dim listerg As New ImportBilder
        prefstrErrMsg = ""

        Try
            Dim liste As New ImportBilder
            Dim _dataAccess = AppSettings.DataAccess

            'erst einmal die Abfrage  zusammenbasteln
            Dim strSQL As String = "SELECT * " &
                    "FROM " & _dataAccess.GetTableName("Velvelor", "ImportPhotoApp") & " " &
                    "WHERE ImportDatum >= @Stichtag " &
                    "ORDER BY ImportDatum desc"

            ' Today minus 30 days, compared with >=. Imports from exactly 30 days ago are still
            ' included.
            Dim dtStichtagVon = DateAdd(DateInterval.Day, -30, Date.Today)
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("Stichtag", dtStichtagVon)

            Dim _dbData As DataSet
            _dbData = _dataAccess.DBSelectDS("Velvelor", strSQL, colParameters)

            'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                Dim newImport As New ImportBild

                newImport.FileName = DataAccess.CStr(_dbDataRow("FileName"))
                newImport.GeraeteName = DataAccess.CStr(_dbDataRow("GeraeteName"))
                newImport.ImportDatum = DataAccess.CDate(_dbDataRow("ImportDatum"))
                newImport.AufnahmeDatum = DataAccess.CDate(_dbDataRow("AufnahmeDatum"))
                newImport.KundeNr = DataAccess.CStr(_dbDataRow("KundeNr"))
                newImport.KundeName = DataAccess.CStr(_dbDataRow("KundeName"))
                newImport.Latitude = DataAccess.CDbl(_dbDataRow("Latitude"))
                newImport.Longitude = DataAccess.CDbl(_dbDataRow("Longitude"))
                newImport.PrjNr = DataAccess.CStr(_dbDataRow("PrjNr"))
                newImport.PrjSuchbegriff = DataAccess.CStr(_dbDataRow("PrjSuchbegriff"))
                newImport.Reparatur = DataAccess.CBool(_dbDataRow("Reparatur"))
                newImport.ZusatzInfo = DataAccess.CStr(_dbDataRow("ZusatzInfo"))
                ' A PrjNr of eight zeros is replaced by display text, and so is an empty search
                ' term. PrjNrAndSuchbegriff is built from these display values, e.g. "ohne
                ' Projektzuordnung (kein Suchbegriff)".
                If newImport.PrjNr = "00000000" Then newImport.PrjNr = "ohne Projektzuordnung"
                If String.IsNullOrEmpty(newImport.PrjSuchbegriff) Then
                    newImport.PrjSuchbegriff = "kein Suchbegriff"
                End If
                newImport.PrjNrAndSuchbegriff = newImport.PrjNr & " (" & newImport.PrjSuchbegriff & ")"

                ' Relative file names are resolved under VelvelorDokuPath. Rooted names go through
                ' ChangeDrive with VelvelorPfadServer.
                If Not IO.Path.IsPathRooted(newImport.FileName) Then
                    newImport.FileName = AppSettings.VelvelorDokuPath & newImport.FileName
                Else
                    newImport.FileName = Common.VB.Classes.PathHelper.ChangeDrive(newImport.FileName, False, AppSettings.VelvelorPfadServer)
                End If

                ' A missing file empties FileName but keeps the entry, so the import still shows
                ' and callers can test FileName for emptiness.
                If Not IO.File.Exists(newImport.FileName) Then
                    newImport.FileName = String.Empty
                End If

                liste.Liste.Add(newImport)
            Next
            _dbData = Nothing

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

#End Region

#Region "Importierte Dokus"

    ''' <summary>
    ''' Lists imported documents from the last 30 days, newest first, with the same path resolution
    ''' as ImportBilderLaden. Missing files are not blanked here, and empty fields get display
    ''' defaults.
    ''' </summary>
    Public Function ImportDokusLaden(ByRef prefstrErrMsg As String) As ImportDokus
        Dim listerg As New ImportDokus
        prefstrErrMsg = ""

        Try
            Dim liste As New ImportDokus
            Dim _dataAccess = AppSettings.DataAccess

            'erst einmal die Abfrage  zusammenbasteln
            Dim strSQL As String = "SELECT PrjNr, PrjSuchbegriff, Reparatur, FileName, ImportDatum, DokuBezeichnung " &
                    "FROM " & _dataAccess.GetTableName("Velvelor", "ImportDokuApp") & " " &
                    "WHERE ImportDatum >= @Stichtag " &
                    "ORDER BY ImportDatum desc"

            Dim dtStichtagVon = DateAdd(DateInterval.Day, -30, Date.Today)
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("Stichtag", dtStichtagVon)

            Dim _dbData As DataSet
            _dbData = _dataAccess.DBSelectDS("Velvelor", strSQL, colParameters)

            'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                Dim newImport As New ImportDoku

                newImport.FileName = DataAccess.CStr(_dbDataRow("FileName"))
                ' An ImportDatum that yields no date falls back to 2000-01-01.
                newImport.ImportDatum = If(DataAccess.CDate(_dbDataRow("ImportDatum")), New Date(2000, 1, 1))
                newImport.PrjNr = DataAccess.CStr(_dbDataRow("PrjNr"))
                newImport.PrjSuchbegriff = DataAccess.CStr(_dbDataRow("PrjSuchbegriff"))
                newImport.Reparatur = DataAccess.CBool(_dbDataRow("Reparatur"))
                newImport.DokuBezeichnung = DataAccess.CStr(_dbDataRow("DokuBezeichnung"))

                ' Relative names are appended to VelvelorDokuPath by simple concatenation, so that
                ' path needs its trailing separator. Rooted names are passed to
                ' PathHelper.ChangeDrive with the server path.
                If Not IO.Path.IsPathRooted(newImport.FileName) Then
                    newImport.FileName = AppSettings.VelvelorDokuPath & newImport.FileName
                Else
                    newImport.FileName = Common.VB.Classes.PathHelper.ChangeDrive(newImport.FileName, False, AppSettings.VelvelorPfadServer)
                End If

                If String.IsNullOrEmpty(newImport.PrjSuchbegriff) Then
                    newImport.PrjSuchbegriff = "kein Suchbegriff"
                End If
                If String.IsNullOrEmpty(newImport.DokuBezeichnung) Then
                    newImport.DokuBezeichnung = "unbekanntes Dokument"
                End If
                newImport.PrjNrAndSuchbegriff = newImport.PrjNr & " (" & newImport.PrjSuchbegriff & ")"

                liste.Liste.Add(newImport)
            Next
            _dbData = Nothing

            listerg = liste

        Catch ex As SqlException
            ' This Catch comes before the general one, so SQL errors get a hint that the
            ' ImportDokuApp table may not exist. VB takes the first matching Catch, so swapping
            ' the order would hide the hint.
            prefstrErrMsg = "Möglicherweise liegt die Tabelle: ImportDokuApp nicht vor." & vbCrLf & vbCrLf & Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

#End Region

#Region "Importierte Zeiten"

    ''' <summary>
    ''' Lists labour-time rows imported from the time app within the last three months. Each row
    ''' carries employee, wage type and project or repair search term, sorted by project number and
    ''' then newest date.
    ''' </summary>
    Public Function ImportZeitenLaden(ByRef prefstrErrMsg As String) As ImportZeiten

        Dim listerg As New ImportZeiten
        prefstrErrMsg = ""

        Try
            Dim liste As New ImportZeiten

            'Let's assume: Times imported at least three months in the past do not need a correction anymore
            Dim dtStichtagVon As Date = DateAdd(DateInterval.Month, -3, Date.Today)

            Dim _dataAccess = AppSettings.DataAccess

            'erst einmal die Abfrage  zusammenbasteln
            Dim strSQL As String = "SELECT Lohn.RecordNr, Lohn.Datum, Lohn.PrjNr As LohnPrjNr, Lohn.ZeitKommt, Lohn.ZeitGeht, Lohn.MitarbeiterRecNr, Lohn.Stunden_1, Lohn.LohnartRecNr_1, Lohn.Reparatur, "
            strSQL = strSQL & "Mitarb.Nummer, Mitarb.Name1, "
            strSQL = strSQL & "Lohnart.Nummer, Lohnart.Bezeichnung, "
            strSQL = strSQL & "Prj.PrjSuchbegriff, "
            strSQL = strSQL & "Rep.RepSuchbegriff "
            strSQL = strSQL & "FROM "
            ' For JET, three brackets open here and close after the first three joins, as the
            ' chained joins require. SQL Server takes the plain text.
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & "((("
            End If
            strSQL = strSQL & _dataAccess.GetTableName("Nachka", "Lohnwerte") & " AS Lohn INNER JOIN " & _dataAccess.GetFullTableName("SMitarb", "Stammdaten")
            strSQL = strSQL & " as Mitarb ON Lohn.MitarbeiterRecNr = Mitarb.RecordNr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "INNER JOIN " & _dataAccess.GetTableName("Nachka", "Lohnarten") & " as Lohnart ON "
            strSQL = strSQL & "Lohn.LohnartRecNr_1 = Lohnart.RecordNr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT OUTER JOIN " & _dataAccess.GetFullTableName("Repara", "Vormaske") & " as Rep ON Lohn.PrjNr =  Rep.RepNr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT OUTER JOIN " & _dataAccess.GetFullTableName("Projek", "Vormaske") & " as Prj ON Lohn.PrjNr = Prj.PrjNr "
            ' ImpoZeitApp is bound as True, so only rows flagged as imported are returned, and
            ' only those on or after the cut-off date.
            strSQL = strSQL & "WHERE Lohn.ImpoZeitApp = @ImpoZeitApp and Lohn.Datum >= @Stichtag "
            strSQL = strSQL & "ORDER by Lohn.PrjNr, Lohn.Datum desc"

            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("ImpoZeitApp", True)
            colParameters.Add("Stichtag", dtStichtagVon)

            Dim _dbData As DataSet
            _dbData = _dataAccess.DBSelectDS("Nachka", strSQL, colParameters)
            Dim anzahl = _dbData.Tables(0).Rows.Count

            'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                Dim newImport As New ImportZeit

                ' Each IIf substitutes a default for DBNull: empty text, 2000-01-01 for dates, or
                ' 0 for hours. This keeps rows with incomplete data in the list.
                newImport.PrjNr = IIf(Not IsDBNull(_dbDataRow("LohnPrjNr")), _dbDataRow("LohnPrjNr").ToString(), String.Empty)
                newImport.PrjSuchbegriff = "[Suchbegriff]"
                newImport.Datum = IIf(Not IsDBNull(_dbDataRow("Datum")), _dbDataRow("Datum"), New Date(2000, 1, 1))
                newImport.ZeitKommt = IIf(Not IsDBNull(_dbDataRow("ZeitKommt")), _dbDataRow("ZeitKommt"), New Date(2000, 1, 1, 0, 0, 0))
                newImport.ZeitGeht = IIf(Not IsDBNull(_dbDataRow("ZeitGeht")), _dbDataRow("Zeitgeht"), New Date(2000, 1, 1, 0, 0, 0))
                newImport.Name1 = IIf(Not IsDBNull(_dbDataRow("Name1")), _dbDataRow("Name1").ToString(), String.Empty)
                newImport.Stunden_1 = IIf(Not IsDBNull(_dbDataRow("Stunden_1")), _dbDataRow("Stunden_1"), 0)
                newImport.LohnartNr = IIf(Not IsDBNull(_dbDataRow("Nummer")), _dbDataRow("Nummer").ToString(), String.Empty)
                newImport.LohnartBez = IIf(Not IsDBNull(_dbDataRow("Bezeichnung")), _dbDataRow("Bezeichnung").ToString(), String.Empty)
                ' The Reparatur flag picks which search term is used: the repair join for repairs,
                ' the project join otherwise. Both joins are outer, so the chosen one may be
                ' empty.
                If CBool(_dbDataRow("Reparatur")) Then
                    newImport.PrjSuchbegriff = IIf(Not IsDBNull(_dbDataRow("RepSuchbegriff")), _dbDataRow("RepSuchbegriff").ToString(), String.Empty)
                Else
                    newImport.PrjSuchbegriff = IIf(Not IsDBNull(_dbDataRow("PrjSuchbegriff")), _dbDataRow("PrjSuchbegriff").ToString(), String.Empty)
                End If
                ' The term is added in brackets only when it is non-empty. "12345" with term "Bad"
                ' gives "12345 (Bad)", and with no term just "12345".
                newImport.PrjNrAndSuchbegriff = newImport.PrjNr
                If Not String.IsNullOrEmpty(newImport.PrjSuchbegriff) Then
                    newImport.PrjNrAndSuchbegriff &= " (" & newImport.PrjSuchbegriff & ")"
                End If

                liste.Liste.Add(newImport)
            Next
            _dbData = Nothing

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

#End Region

#Region "Allgemeine Adress-Daten lesen"

    ''' <summary>
    ''' Fills a Kunde from the address table that matches the kind letter, using only the first
    ''' matching row. With an unknown letter, or an empty number, only Art and KundeNr are set.
    ''' </summary>
    Private Sub KundendatenFuellen(ByRef pKunde As Kunde, pstrKundeNr As String, pstrKundeArt As String)

        Dim strTable As String = ""
        pKunde.Art = pstrKundeArt
        ' KundeNr is stored with the kind letter as prefix, e.g. kind "K" and number "10023" give
        ' "K10023". The database lookup uses the bare number.
        pKunde.KundeNr = pstrKundeArt & pstrKundeNr
        Select Case pstrKundeArt
            Case "K" 'Kunde
                strTable = "SKunde"
            Case "L" 'Lieferant
                strTable = "SLiefe"
            Case "A" 'Architekt
                strTable = "SArchi"
            Case "I" 'Installateur
                strTable = "SInter"
            Case "S" 'Adresse
                strTable = "SAdres"
            Case Else
                Exit Sub
        End Select

        ' With an empty customer number no query runs, and the Kunde keeps only Art and KundeNr
        ' from above.
        If Not String.IsNullOrEmpty(pstrKundeNr) Then

            Dim _dataAccess = AppSettings.DataAccess

            Dim strSQL As String = "SELECT Name1, Name2, Straße, PLZ1, Ort, Telefon1, Telefon2, Mobil1 FROM "
            strSQL = strSQL & _dataAccess.GetTableName(strTable, "Adressen") & " WHERE KundenNr=@KundenNr"
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("KundenNr", pstrKundeNr)
            Dim _dbData As DataSet = _dataAccess.DBSelectDS(strTable, strSQL, colParameters)

            ' When no address row matches, the name and address fields of pKunde are left as they
            ' were.
            If _dbData.Tables(0).Rows.Count <> 0 Then
                Dim _dbDataRow = _dbData.Tables(0).Rows(0)
                pKunde.KundeName1 = _dbDataRow("Name1").ToString
                pKunde.KundeName2 = _dbDataRow("Name2").ToString
                pKunde.KundeOrt = _dbDataRow("Ort").ToString
                pKunde.KundePLZ = _dbDataRow("PLZ1").ToString
                pKunde.KundeStrasse = _dbDataRow("Straße").ToString
                pKunde.KundeTelefon1 = _dbDataRow("Telefon1").ToString
                pKunde.KundeTelefon2 = _dbDataRow("Telefon2").ToString
                pKunde.KundeMobil = _dbDataRow("Mobil1").ToString
                _dbData = Nothing
            End If
        End If

    End Sub

#End Region

#Region "Offene Posten"

#Region "Lieferantenrechnungen"

    ''' <summary>
    ''' Gathers the supplier invoices and credit notes of the given user in the three review states.
    ''' It drops those whose balance is zero, wraps the rest in view models and, when module 1500 is
    ''' licensed, marks entries whose archived document is checked out.
    ''' </summary>
    Public Function LieferantenBuchungenLaden(pBenutzer As Common.VB.Data.Entities.VelvelorPasswd, ByRef prefstrErrMsg As String) As LieferantenBuchungen
        Try
            Dim liste As New LieferantenBuchungen

            Dim repo As New LieferantenBuchungRepository(AppSettings.DataAccess)
            ' Six repository calls cover each combination of Rechnung/Gutschrift with
            ' ungeprüft/geprüft/abgelehnt. Their results are appended in that order.
            Dim listBuchungen = repo.GetListByBuchungsartStatusRechnungBenutzerNummer("Rechnung", "ungeprüft", pBenutzer.Nummer, prefstrErrMsg)

            Dim listVMBuchungen = repo.GetListByBuchungsartStatusRechnungBenutzerNummer("Rechnung", "geprüft", pBenutzer.Nummer, prefstrErrMsg)
            listBuchungen.AddRange(listVMBuchungen)
            listVMBuchungen = repo.GetListByBuchungsartStatusRechnungBenutzerNummer("Rechnung", "abgelehnt", pBenutzer.Nummer, prefstrErrMsg)
            listBuchungen.AddRange(listVMBuchungen)
            listVMBuchungen = repo.GetListByBuchungsartStatusRechnungBenutzerNummer("Gutschrift", "ungeprüft", pBenutzer.Nummer, prefstrErrMsg)
            listBuchungen.AddRange(listVMBuchungen)
            listVMBuchungen = repo.GetListByBuchungsartStatusRechnungBenutzerNummer("Gutschrift", "geprüft", pBenutzer.Nummer, prefstrErrMsg)
            listBuchungen.AddRange(listVMBuchungen)
            listVMBuchungen = repo.GetListByBuchungsartStatusRechnungBenutzerNummer("Gutschrift", "abgelehnt", pBenutzer.Nummer, prefstrErrMsg)
            listBuchungen.AddRange(listVMBuchungen)

            ' Each booking's balance is fetched on its own. The first error text stops the method
            ' and returns an empty container, discarding everything gathered so far.
            For Each buchung In listBuchungen
                buchung.Saldo = repo.GetSaldo(buchung.LieferantNr, buchung.RechnungsNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return New LieferantenBuchungen
            Next
            'Sollte der Saldo gleich 0 sein, so wird die Rechnung nicht weiter verarbeitet!
            listBuchungen = listBuchungen.Where(Function(b) b.Saldo <> 0).ToList

            ' Each remaining booking becomes a LieferantenBuchungViewModel carrying the user's
            ' name and the local machine name.
            listBuchungen.ForEach(Sub(b) liste.Liste.Add(New ViewModels.LieferantenBuchungViewModel(b, pBenutzer.Name, Environment.MachineName)))


            'Checkout-Documente, falls Codex DMS aktiviert ist >> wird als Markierung in der Dokumentenspalte angezeigt
            If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then
                ' Every checkout is matched to at most one view model, the first whose
                ' ArchivDMSGUID equals the checkout's DokumentGUID. Checkouts without a match are
                ' ignored.
                Dim listDokuCheckout = AppSettings.DokuMan.GetAlleDokumentCheckouts
                For Each checkout In listDokuCheckout
                    Dim buchungViewModel = liste.Liste.FirstOrDefault(Function(b) b.Model.ArchivDMSGUID = checkout.DokumentGUID)
                    If Not IsNothing(buchungViewModel) Then
                        buchungViewModel.DokumentCheckout = checkout
                    End If
                Next
            End If

            Return liste
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Return New LieferantenBuchungen
        End Try
    End Function

    ''' <summary>
    ''' Saves a supplier booking through the repository. An optional list of property names is
    ''' copied into repo.PropertiesFilter before Update; Nothing leaves the filter as the repository
    ''' starts it.
    ''' </summary>
    Public Sub LieferantenBuchungSpeichern(pBuchung As LieferantenBuchung, ByRef prefstrErrMsg As String, Optional plisPropertiesFilter As List(Of String) = Nothing)
        Try
            Dim repo As New LieferantenBuchungRepository(AppSettings.DataAccess)
            If Not IsNothing(plisPropertiesFilter) Then
                plisPropertiesFilter.ForEach(Sub(strProp) repo.PropertiesFilter.Add(strProp))
            End If

            repo.Update(pBuchung, prefstrErrMsg)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

#End Region

#Region "OP's (Forderungen)"

    ''' <summary>
    ''' Writes only the Notizen text of the customer booking with this BuchungsNr; no other column
    ''' changes.
    ''' </summary>
    Public Sub NotizenAktualisieren(pBuchung As Buchung, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim strSQL As String = "UPDATE " & _dataAccess.GetTableName("OP", "BuchungenKunden") & " SET Notizen = @Notizen " &
                                   "WHERE BuchungsNr = @BuchungsNr"

            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("Notizen", pBuchung.Notizen)
            colParameters.Add("BuchungsNr", pBuchung.BuchungsNr)
            _dataAccess.DBNonQuery("OP", strSQL, colParameters)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the list of customer receivables that are due for dunning. It groups bookings per
    ''' customer, project and invoice, keeps groups whose summed amount is negative, and decides
    ''' from the last dunning date and the fee-table period whether a new reminder is due. The
    ''' result is sorted by due date.
    ''' </summary>
    Public Function OPLaden(ByRef prefstrErrMsg As String) As Buchungen

        Dim listerg As New Buchungen
        prefstrErrMsg = ""

        Try
            Dim liste As New Buchungen
            Dim _dataAccess = AppSettings.DataAccess

            Dim strSQL As String = ""
            Dim colParameters As New Dictionary(Of String, Object)

            ' Missing storage ends the method early without error text: the JET file for "OP", or
            ' either needed table on SQL Server.
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                If Not IO.File.Exists(_dataAccess.GetJETDBPath("OP")) Then Exit Try
            ElseIf _dataAccess.DBType = DataAccess.EnumDBType.SQL Then
                If Not _dataAccess.GetTableExists("OP", "BuchungenKunden") Then Exit Try
                If Not _dataAccess.GetTableExists("OP", "Mahngebühren") Then Exit Try
            End If

            ' Only users whose Passwd row has AufrufOP set get any data. Others receive an empty
            ' list and no message.
            strSQL = "Select AufrufOP FROM " & _dataAccess.GetTableName("Velvelor", "Passwd") & " WHERE Nummer=@PersonenID"
            colParameters.Clear()
            colParameters.Add("PersonenID", AppSettings.UserNr.ToString)
            Dim blnZugriff As Boolean = DataAccess.CBool(_dataAccess.DBScalar("Velvelor", strSQL, colParameters))

            If blnZugriff Then
                ' Grouping sums Betrag per customer, project and invoice number. MIN(BuchungsNr)
                ' picks one representative booking per group, which is later reloaded in full.
                strSQL = "SELECT Kundennr, ProjektNr, RechnungsNr, SUM(Betrag) AS Summe, "
                strSQL = strSQL & "MIN(BuchungsNr) AS OPNr "
                strSQL = strSQL & "FROM " & _dataAccess.GetTableName("OP", "BuchungenKunden") & " "
                strSQL = strSQL & "WHERE "

                If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                    ' Invoices count only once their due date, Datum plus Fälligkeit days, has
                    ' been reached. Other booking kinds count at once, apart from the two warranty
                    ' kinds excluded below.
                    strSQL = strSQL & "((Buchungsart='Rechnung' AND DateAdd('d',Fälligkeit,Datum)<= Now) "
                ElseIf _dataAccess.DBType = DataAccess.EnumDBType.SQL Then
                    strSQL = strSQL & "((Buchungsart='Rechnung' AND DateAdd(dd,Fälligkeit,Datum)<= GETDATE()) "
                End If

                strSQL = strSQL & "OR Buchungsart <> 'Rechnung') "
                strSQL = strSQL & "AND Buchungsart <> 'Gewährleistung' AND Buchungsart <> 'GewährZahlung' "
                strSQL = strSQL & "GROUP BY Kundennr, ProjektNr, Rechnungsnr "
                ' HAVING keeps only groups whose summed Betrag is below zero.
                strSQL = strSQL & "HAVING SUM(Betrag) < 0 "
                strSQL = strSQL & "ORDER BY Kundennr, RechnungsNr, ProjektNr"

                Dim _dbData As DataSet
                _dbData = _dataAccess.DBSelectDS("OP", strSQL, Nothing)

                Dim _dbMahngebuehr As DataSet
                ' The fee table is ordered by Stufe, so row n-1 holds the settings for dunning
                ' level n. The Zeitraum lookup below relies on this.
                _dbMahngebuehr = _dataAccess.DBSelectDS("OP", "SELECT * FROM " & _dataAccess.GetTableName("OP", "Mahngebühren") & " ORDER BY Stufe", Nothing)


                'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
                For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                    ' Sums between -0.01 and 0 are skipped, so leftover cent fractions such as
                    ' -0.004 do not produce a reminder.
                    If DataAccess.CDbl(_dbDataRow("Summe")) < (-0.01) Then

                        colParameters.Clear()
                        colParameters.Add("BuchungsNr", _dbDataRow("OPNr"))

                        ' Loads the full representative booking for the group. Rows(0) assumes the
                        ' MIN(BuchungsNr) row is present.
                        strSQL = "SELECT * FROM " & _dataAccess.GetTableName("OP", "BuchungenKunden") & " WHERE BuchungsNr=@BuchungsNr"

                        Dim _dbData_Single = _dataAccess.DBSelectDS("OP", strSQL, colParameters)
                        Dim _dbDataRow_single = _dbData_Single.Tables(0).Rows(0)

                        ' The next level is the stored level plus one, capped at 4. With no stored
                        ' level it stays 0. Example: stored 2 gives 3, stored 4 or 5 gives 4.
                        Dim intNeueMahnstufe As Integer = 0
                        If Not _dbDataRow_single("Mahnstufe").ToString = "" Then
                            'Wenn die Mahnstufe vergeben ist, dann Alte Mahnstufe + 1 als neue Mahnstufe eintragen, max. bis zur Stufe 4
                            If DataAccess.CInt(_dbDataRow_single("Mahnstufe")) < 4 Then
                                intNeueMahnstufe = DataAccess.CInt(_dbDataRow_single("Mahnstufe")) + 1
                            Else
                                intNeueMahnstufe = 4
                            End If
                        End If

                        ' boolMahnung decides whether the group is listed at all. datMahndatum and
                        ' intZeitraum are only set on the fee-table path.
                        Dim boolMahnung As Boolean = False
                        Dim datMahndatum As Date
                        Dim intZeitraum As Integer

                        'Prüfen, ob eine Mahnung geschrieben wird oder nicht
                        If _dbDataRow_single("Mahndatum").ToString = "" Then
                            boolMahnung = True
                        Else
                            ' A booking never dunned before is always listed. Otherwise, when the
                            ' fee table has a row for the new level, the last dunning date plus
                            ' that level's Zeitraum must be today or earlier. Example: last
                            ' reminder 03-01 with Zeitraum 14 is due from 03-15. Without a fee row
                            ' it is always listed.
                            Select Case intNeueMahnstufe > 0 AndAlso _dbMahngebuehr.Tables(0).Rows.Count >= intNeueMahnstufe
                                Case True
                                    'es gibt eine Mahngebühr für die neue Mahnstufe --> wenn letzte Mahnung älter als der Zeitraum der Stufe, dann eine neue schreiben
                                    datMahndatum = If(DataAccess.CDate(_dbDataRow_single("Mahndatum")), New Date(1900, 1, 1))
                                    ' Zeitraum is read from row intNeueMahnstufe - 1; the level >
                                    ' 0 check guarantees the index is not negative.
                                    intZeitraum = DataAccess.CInt(_dbMahngebuehr.Tables(0).Rows(intNeueMahnstufe - 1)("Zeitraum"))
                                    If datMahndatum.AddDays(intZeitraum) <= Now.ToShortDateString Then boolMahnung = True
                                Case Else
                                    'es gibt keine Mahngebühr für die neue Mahnstufe --> immer wenn es möglich ist, eine neue schreiben
                                    boolMahnung = True
                            End Select
                        End If
                        If boolMahnung Then
                            Dim newBuchung As New Buchung
                            ' Ausstand is the group total with its sign flipped, e.g. -250.00
                            ' becomes 250.00. Betrag below is the representative booking's own
                            ' absolute amount, not the total.
                            newBuchung.Ausstand = (DataAccess.CDbl(_dbDataRow("Summe")) * (-1))
                            newBuchung.Buchungsart = Buchung.eBuchungsart.Mahnung

                            ' Datum is converted once with a 1900-01-01 fallback. The due date
                            ' below reuses it, even when Belegdatum itself is left unset because
                            ' Datum is blank.
                            Dim dateBelegdatum As Date = If(DataAccess.CDate(_dbDataRow_single("Datum")), New Date(1900, 1, 1))
                            'Belegdatum
                            If _dbDataRow_single("Datum").ToString.Length > 0 Then
                                newBuchung.Belegdatum = dateBelegdatum
                            End If
                            'Betrag
                            If _dbDataRow_single("Betrag").ToString.Length > 0 Then
                                newBuchung.Betrag = Math.Abs(DataAccess.CDbl(_dbDataRow_single("Betrag")))
                            End If
                            'Fälligkeit
                            If _dbDataRow_single("Fälligkeit").ToString = "" Then
                                ' An empty Fälligkeit means due on the document date; otherwise
                                ' the number of days is added, e.g. Datum 03-01 with 14 gives
                                ' 03-15.
                                newBuchung.Faelligkeitsdatum = dateBelegdatum
                            Else
                                newBuchung.Faelligkeitsdatum = dateBelegdatum.AddDays(DataAccess.CInt(_dbDataRow_single("Fälligkeit")))
                            End If
                            'Mahnstufe
                            If Not _dbDataRow_single("Mahnstufe").ToString = "" Then
                                newBuchung.Mahnstufe = DataAccess.CInt(_dbDataRow_single("Mahnstufe"))
                            End If
                            'Notizen
                            If _dataAccess.GetTableFieldExists("OP", "BuchungenKunden", "Notizen") Then
                                ' Notizen is read only when the column exists in this database, so
                                ' older table layouts do not fail on a missing column.
                                newBuchung.Notizen = _dbDataRow_single("Notizen").ToString
                            Else
                                newBuchung.Notizen = String.Empty
                            End If

                            'BuchungsNr
                            newBuchung.BuchungsNr = _dbDataRow_single("BuchungsNr").ToString

                            'Projektdaten-Teil
                            newBuchung.Projekt = New Projekt
                            'Kennzeichen auf Projekt (A) oder Reparatur (R) testen
                            Dim kennzeichen = Projekt.PrjKennzeichen.Projekt
                            ' A leading "R" in ProjektNr marks a repair; any other first character
                            ' counts as a project.
                            If Left(_dbDataRow_single("ProjektNr").ToString, 1) = "R" Then kennzeichen = Projekt.PrjKennzeichen.Reparatur
                            'ProjektNr umwandeln --> ohne Kennung
                            Dim prjNr = _dbDataRow_single("ProjektNr").ToString
                            ' The first character is stripped whenever the text is longer than one
                            ' character, e.g. "R00001234" becomes repair "00001234". A
                            ' one-character value is passed unchanged.
                            If _dbDataRow_single("ProjektNr").ToString.Length > 1 Then prjNr = _dbDataRow_single("ProjektNr").ToString.Substring(1)
                            'Projekt- bzw. Reparaturdaten holen
                            ProjektdatenFuellen(newBuchung.Projekt, kennzeichen, prjNr)

                            'Kundendaten
                            newBuchung.Projekt.PrjKunde.KundeName1 = _dbDataRow_single("KundenName").ToString
                            newBuchung.Projekt.PrjKunde.KundeStrasse = _dbDataRow_single("Kundenstraße").ToString
                            newBuchung.Projekt.PrjKunde.KundePLZ = _dbDataRow_single("KundenPLZ").ToString
                            newBuchung.Projekt.PrjKunde.KundeOrt = _dbDataRow_single("KundenOrt").ToString
                            newBuchung.Projekt.PrjKunde.KundeNr = _dbDataRow_single("KundenNr").ToString

                            'Rechnungsnummer
                            newBuchung.RechnungsNummer = _dbDataRow_single("RechnungsNr").ToString

                            'Jetzt die Rechnung der Liste hinzufügen
                            liste.Liste.Add(newBuchung)
                        End If
                    End If
                Next

                ' Sorting happens on a copy, since the container is refilled;
                ' Buchung.SortOPDataByFälligkeit defines the order.
                Dim list = liste.Liste.ToList
                list.Sort(AddressOf Buchung.SortOPDataByFälligkeit)
                liste.Liste.Clear()
                list.ForEach(Sub(b) liste.Liste.Add(b))

                _dbData = Nothing
                _dbMahngebuehr = Nothing
            End If
            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

#End Region

#End Region

#Region "Newsletter"

    ''' <summary>
    ''' Lists up to ten newsletter PDFs from the server folder, newest name first. The date is
    ''' parsed from each file name, and empty files are deleted instead of listed.
    ''' </summary>
    Public Function NewsletterListLaden(ByRef prefstrErrMsg As String) As NewsletterList

        Dim listerg As New NewsletterList
        prefstrErrMsg = ""

        Try
            Dim liste As New NewsletterList

            ' The folder is created when missing, so a new installation gets an empty list rather
            ' than an error.
            Dim strPfad As String = AppSettings.VelvelorPfadServer & "IxtaRex\" & NEWSLETTERPATH
            If Not IO.Directory.Exists(strPfad) Then
                IO.Directory.CreateDirectory(strPfad)
            End If

            Dim dirInfo As New IO.DirectoryInfo(strPfad)
            ' The ten question marks require a ten-character base name. Sorting names in
            ' descending order yields the newest first, because the yyMMddHHmm format sorts like
            ' the date.
            Dim arrFiles As IO.FileInfo() = dirInfo.GetFiles("??????????.pdf")
            'nur die 10 neuesten Newsletter anzeigen
            Dim arrNeueste As IO.FileInfo() = arrFiles.OrderByDescending(Function(fi) fi.Name).ToArray.Take(10).ToArray

            For Each fileInfo As IO.FileInfo In arrNeueste
                ' The version is the name without its four-character ".pdf" suffix.
                Dim strVersion As String = fileInfo.Name.Substring(0, fileInfo.Name.Length - 4)
                Dim datVersion As Date
                ' "2403151030" parses to 2024-03-15 10:30. Names that do not match the pattern get
                ' 2000-01-01 instead of failing.
                If Not Date.TryParseExact(strVersion, "yyMMddHHmm", Nothing, DateTimeStyles.None, datVersion) Then
                    datVersion = New Date(2000, 1, 1)
                End If

                ' Zero-length files are deleted and skipped after the top ten were chosen, so the
                ' list can hold fewer than ten entries.
                If fileInfo.Length = 0 Then
                    Common.VB.Classes.FileHelper.DeleteFile(strPfad & IO.Path.DirectorySeparatorChar & fileInfo.Name)
                Else
                    liste.Liste.Add(New Newsletter With {.Datum = datVersion,
                                                         .PDFFileName = fileInfo.FullName,
                                                         .Beschreibung = String.Empty,
                                                         .Version = strVersion})
                End If
            Next

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

    ''' <summary>
    ''' Reads all newsletter version records from the Infothek web-server database, highest
    ''' VersionNr first. Without a network connection it returns an empty list with no error text.
    ''' </summary>
    Public Function NewsletterVersionenLaden(ByRef prefstrErrMsg As String) As NewsletterVersionen

        Dim listerg As New NewsletterVersionen
        prefstrErrMsg = ""

        Try
            Dim liste As New NewsletterVersionen

            ' Checking network availability first avoids waiting on a connection attempt when the
            ' machine is offline.
            If Not System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then
                listerg = liste
                Exit Try
            End If

            Dim myCon As SqlConnection = Nothing
            ' The Finally below closes and disposes this connection even when Open or Fill fails.
            If IsNothing(myCon) Then myCon = New SqlConnection(AppSettings.ConnectionStringWebServerInfothek)

            Dim _dbData As New DataSet
            Dim strSQL As String = String.Empty
            strSQL = "SELECT * FROM Versionen ORDER BY VersionNr DESC"
            Dim sqlCom As New SqlCommand(strSQL, myCon)

            Dim sqlAdap As New SqlDataAdapter

            Try
                myCon.Open()
                sqlAdap.SelectCommand = sqlCom
                sqlAdap.Fill(_dbData)
            Finally
                myCon.Close()
                myCon.Dispose()
            End Try
            myCon = Nothing

            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                Dim newVersion As New NewsletterVersion
                newVersion.VersionNr = _dbDataRow("VersionNr").ToString
                ' CDate runs without a DBNull guard, so a missing DatumUpload raises an exception,
                ' and the whole list comes back empty with an error text.
                newVersion.DatumUpload = CDate(_dbDataRow("DatumUpload"))
#Disable Warning BC42016 ' Konvertierung von "Object" in "String".
                newVersion.Beschreibung = IIf(IsDBNull(_dbDataRow("Beschreibung")), String.Empty, _dbDataRow("Beschreibung").ToString).ToString
#Enable Warning BC42016 ' Konvertierung von "Object" in "String".
                liste.Liste.Add(newVersion)
            Next

            _dbData = Nothing

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

#End Region

#Region "OutlookTermine"

    ''' <summary>
    ''' Reads the appointments of the week that contains the reference date from the default Outlook
    ''' calendar. If Outlook is not installed it logs this and returns an empty list.
    ''' </summary>
    Public Function OutlookTermineLaden(pdatStichtag As Date, ByRef prefstrErrMsg As String) As Termine

        prefstrErrMsg = ""
        Dim listErg As New Termine

        Try

            If IsOutlookInstalled Then
                Dim calFolder = CType(Application.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar), Microsoft.Office.Interop.Outlook.Folder)

                ' 2000-01-01 is treated as "no date given" and replaced with today.
                If pdatStichtag = New Date(2000, 1, 1) Then pdatStichtag = Date.Today
                'Datum bis zum Wochenende ermitteln
                Dim dateFrom As Date = DateTimeFunctions.GetDatumErsterTagWoche(pdatStichtag)
                ' The range runs from the first day of the week through six days later, covering
                ' seven calendar days.
                Dim dateTo As Date = DateAdd(DateInterval.Day, 6, dateFrom)

                Dim listAppointments As List(Of Microsoft.Office.Interop.Outlook.AppointmentItem) = GetAppointments(calFolder, dateFrom, dateTo)
                ' Outlook gives all-day events an end at midnight of the following day.
                ' Subtracting one day makes a one-day event on Monday end on Monday, not Tuesday.
                Dim listTermine As List(Of Termin) = listAppointments.Select(Function(a) New Termin With {.Bezeichnung = a.Subject,
                                                                                                           .Notiz = a.Body,
                                                                                                           .StartZeit = a.Start,
                                                                                                           .IsAllDayEvent = a.AllDayEvent,
                                                                                                           .EndeZeit = If(a.AllDayEvent, a.End.AddDays(-1), a.End)
                                                                                                           }).ToList
                listErg.AddTermine(listTermine)

            Else
                Logging.Logger.WriteEntry("Outlook ist nicht installiert.", Diagnostics.TraceEventType.Information)
            End If

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Logging.Logger.WriteEntry(prefstrErrMsg, Diagnostics.TraceEventType.Error)
        End Try

        Return listErg

    End Function

#End Region

#Region "Projekte"

    ''' <summary>
    ''' Marks a project or repair as cancelled. It deletes that project's reminders of kinds below
    ''' 6, then sets Status to 'Absage' in the matching header table.
    ''' </summary>
    Public Sub ProjektAbsagen(pProjekt As Projekt, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            ' The Reparatur clause separates projects from repairs that share a number. For
            ' projects, NULL is accepted explicitly, because "Reparatur <> TRUE" is not true for
            ' NULL rows.
            Dim strSQL As String = "DELETE FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") &
                                        " WHERE ProjektNr = @ProjektNr AND Erinnerungsart < 6" &
                                        " AND (Reparatur " & If(pProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "= @TRUE", "<> @TRUE OR Reparatur IS NULL") & ")"
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("ProjektNr", pProjekt.PrjNr)
            colParameters.Add("TRUE", True)
            _dataAccess.DBNonQuery("Tat", strSQL, colParameters)

            'Button "Absagen" im Projekt
            Dim strTable As String = If(pProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "Repara", "Projek")
            ' Repairs use the Repara table and the RepNr key; projects use Projek and PrjNr.
            Dim strPrjKey As String = If(pProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "Rep", "Prj")
            strSQL = "UPDATE " & _dataAccess.GetTableName(strTable, "Vormaske") & " SET Status = 'Absage' WHERE " & strPrjKey & "Nr = @ProjektNr "
            colParameters.Clear()
            colParameters.Add("ProjektNr", pProjekt.PrjNr)
            _dataAccess.DBNonQuery(strTable, strSQL, colParameters)

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Fills a Projekt in place from its header row, reading the project or repair table according
    ''' to the kind. When no row exists, only PrjNr and Kennzeichen are set.
    ''' </summary>
    Private Sub ProjektdatenFuellen(ByRef pProjekt As Projekt, penuPrjKennzeichen As Projekt.PrjKennzeichen, pstrRepPrjNr As String)

        Dim _dataAccess = AppSettings.DataAccess

        'erst einmal die Abfrage  zusammenbasteln
        pProjekt.PrjNr = pstrRepPrjNr
        pProjekt.Kennzeichen = penuPrjKennzeichen
        ' "Rep" or "Prj" prefixes both the search-term column and the key column, e.g.
        ' RepSuchbegriff and RepNr.
        Dim strPrj As String = If(penuPrjKennzeichen = Projekt.PrjKennzeichen.Reparatur, "Rep", "Prj")
        Dim strTable As String = If(penuPrjKennzeichen = Projekt.PrjKennzeichen.Reparatur, "Repara", "Projek")
        Dim strSQL As String = "SELECT Vormaske." & strPrj & "Suchbegriff, Vormaske.Endwert, "
        strSQL = strSQL & "Vormaske.Bestellzeichen, Vormaske.Sachbearbeiter, "
        strSQL = strSQL & "Vormaske.HNr, Vormaske.HAnrede, Vormaske.HName1, "
        strSQL = strSQL & "Vormaske.HStraße, Vormaske.HPLZ, Vormaske.HOrt, "
        strSQL = strSQL & "Vormaske.HTelefon, Vormaske.HFax "
        ' Repairs get a constant 0 for Soll_StdProjekt and an empty HMobil. The same column names
        ' therefore exist for both kinds, and the row loop can read them without branching.
        strSQL = strSQL & ", " & If(penuPrjKennzeichen = Projekt.PrjKennzeichen.Projekt, "PErg.Soll_StdProjekt ", "0 As Soll_StdProjekt ")
        strSQL = strSQL & ", " & If(penuPrjKennzeichen = Projekt.PrjKennzeichen.Projekt, "Vormaske.HMobil ", "'' As HMobil ")
        strSQL = strSQL & "FROM " & _dataAccess.GetTableName(strTable, "Vormaske") & " As Vormaske "
        If penuPrjKennzeichen = Projekt.PrjKennzeichen.Projekt Then strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetTableName("Projek", "Projektergebnis") & " As PErg ON Vormaske.PrjNr=PErg.PrjNr "
        strSQL = strSQL & "WHERE Vormaske." & strPrj & "Nr = @Nr "
        Dim colParameters As New Dictionary(Of String, Object)
        colParameters.Add("Nr", pProjekt.PrjNr)
        Dim _dbData As DataSet
        _dbData = _dataAccess.DBSelectDS(strTable, strSQL, colParameters)

        'zu diesem Projekt die Projektdaten ermitteln
        For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
            ' Every returned row overwrites the fields, so with several rows the last one decides.
            ' The reminder kind is reset to Keine.
            If _dbDataRow("Endwert").ToString.Length > 0 Then
                pProjekt.PrjAngebotssumme = DataAccess.CDbl(_dbDataRow("Endwert"))
            End If
            pProjekt.PrjBestellzeichen = _dbDataRow("Bestellzeichen").ToString
            pProjekt.PrjKunde = New Kunde(_dbDataRow("HNr").ToString, _dbDataRow("HName1").ToString, "",
                                          _dbDataRow("HStrasse").ToString, _dbDataRow("HPLZ").ToString, _dbDataRow("HOrt").ToString, _dbDataRow("HTelefon").ToString, "", _dbDataRow("HMobil").ToString)
            If _dbDataRow("Soll_StdProjekt").ToString.Length > 0 Then
                pProjekt.Projektstunden = DataAccess.CDbl(_dbDataRow("Soll_StdProjekt"))
            End If
            pProjekt.PrjSuchbegriff = _dbDataRow(strPrj & "Suchbegriff").ToString
            pProjekt.PrjSachbearbeiter = _dbDataRow("Sachbearbeiter").ToString
            pProjekt.Erinnerungsart = Projekt.ePrjErinnerungsart.Keine
        Next
        _dbData = Nothing

    End Sub

    ''' <summary>
    ''' Loads project and repair reminders for the current user, in one of two modes. The normal
    ''' mode covers kinds 1 to 5, each with its own look-ahead. The maintenance mode covers kind 7
    ''' for due maintenance entries without an order number. It adds variant and status texts, and
    ''' can restrict the list to the user's own projects.
    ''' </summary>
    Public Function ProjekteLaden(pbolWartungenLaden As Boolean, ByRef prefstrErrMsg As String) As Projekte

        Dim listerg As New Projekte
        prefstrErrMsg = ""

        Try
            Dim liste As New Projekte
            Dim _dataAccess = AppSettings.DataAccess

            'erst einmal die Abfrage  zusammenbasteln
            Dim colParameters As New Dictionary(Of String, Object)
            Dim strSQL As String = "SELECT Erinn.*, "
            strSQL = strSQL & "PVormaske.PrjSuchbegriff, PVormaske.Endwert, "
            strSQL = strSQL & "PVormaske.Bestellzeichen, PVormaske.Sachbearbeiter, "
            strSQL = strSQL & "PVormaske.HNr, PVormaske.HAnrede, PVormaske.HName1, "
            strSQL = strSQL & "PVormaske.HStraße, PVormaske.HNKZ, PVormaske.HPLZ, PVormaske.HOrt, "
            strSQL = strSQL & "PVormaske.HTelefon, PVormaske.HFax, PVormaske.HMobil, PVormaske.Status, PVormaske.AktVariante"
            strSQL = strSQL & ",PVormaske2.WartungFolgeDatum, PVormaske2.WartungPrjNr, PVormaske2.WartungsProjekt, PVormaske2.WartungsIntervall, PVormaske2.WartungAuftrNr, "
            strSQL = strSQL & "PErg.Soll_StdProjekt, "
            strSQL = strSQL & "RVormaske.RepSuchbegriff, RVormaske.Endwert AS REndwert, "
            strSQL = strSQL & "RVormaske.Bestellzeichen AS RBestellzeichen, RVormaske.Sachbearbeiter AS RSachbearbeiter, "
            strSQL = strSQL & "RVormaske.HNr AS RHNr, RVormaske.HAnrede AS RHAnrede, RVormaske.HName1 AS RHName1, "
            strSQL = strSQL & "RVormaske.HStraße AS RHStraße, RVormaske.HPLZ AS RHPLZ, RVormaske.HOrt AS RHOrt, "
            strSQL = strSQL & "RVormaske.HTelefon AS RHTelefon, RVormaske.HFax AS RHFax, RVormaske.Status AS RStatus "
            strSQL = strSQL & "FROM "
            ' JET gets three opening brackets here, each closed after one of the first three
            ' joins; the fourth join ends the chain.
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & "((("
            End If
            strSQL = strSQL & _dataAccess.GetTableName("Tat", "Erinnerungen") & " As Erinn "
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetFullTableName("Projek", "Vormaske") & " As PVormaske "
            strSQL = strSQL & "ON Erinn.ProjektNr=PVormaske.prjnr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetFullTableName("Projek", "Projektergebnis") & " As PErg "
            strSQL = strSQL & "ON Erinn.ProjektNr=PErg.PrjNr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetFullTableName("Repara", "Vormaske") & " As RVormaske "
            strSQL = strSQL & "ON Erinn.ProjektNr=RVormaske.Repnr "
            If _dataAccess.DBType = DataAccess.EnumDBType.JET Then
                strSQL = strSQL & ") "
            End If
            strSQL = strSQL & "LEFT JOIN " & _dataAccess.GetFullTableName("Projek", "Vormaske2") & " As PVormaske2 "
            strSQL = strSQL & "ON Erinn.ProjektNr=PVormaske2.PrjNr2 "
            strSQL = strSQL & "WHERE ("
            ' Kind 1 is due when dated today or earlier. Kinds 2 to 5 show up early by their day
            ' constants. Example: kind 3 with TageAbgabe 2 and today 03-08 matches dates up to
            ' 03-10.
            If Not pbolWartungenLaden Then
                strSQL = strSQL & "(Erinnerungsart = 1 AND Datum <= @TagHeute)"
                strSQL = strSQL & " OR (Erinnerungsart = 2 AND Datum <= @TageZuschlag)"
                strSQL = strSQL & " OR (Erinnerungsart = 3 AND Datum <= @TageAbgabe)"
                strSQL = strSQL & " OR (Erinnerungsart = 4 AND Datum <= @TagePrjBeginn)"
                strSQL = strSQL & " OR (Erinnerungsart = 5 AND Datum <= @TagePrjEnde)"

                colParameters.Add("TagHeute", DateTime.Today)
                colParameters.Add("TageZuschlag", DateTime.Today.AddDays(TageZuschlag))
                colParameters.Add("TageAbgabe", DateTime.Today.AddDays(TageAbgabe))
                colParameters.Add("TagePrjBeginn", DateTime.Today.AddDays(TagePrjBeginn))
                colParameters.Add("TagePrjEnde", DateTime.Today.AddDays(TagePrjEnde))
            Else
                ' A maintenance reminder is excluded only when the project is a maintenance
                ' project and already has an order number. If either condition fails, it stays.
                strSQL = strSQL & "(Erinnerungsart = 7 AND Datum <= @TagHeute)"
                strSQL = strSQL & " AND (WartungsProjekt <> @TRUE OR WartungsProjekt IS NULL OR WartungAuftrNr='' OR WartungAuftrNr IS NULL)"

                colParameters.Add("TagHeute", DateTime.Today)
                colParameters.Add("TRUE", True)
            End If
            strSQL = strSQL & ")"
            ' As with the other reminders, unassigned rows (NULL or empty Mitarbeiter) are shown
            ' to every user.
            strSQL = strSQL & " AND (Erinn.Mitarbeiter IS NULL Or Erinn.Mitarbeiter='' Or Erinn.Mitarbeiter = @Mitarbeiter) "
            colParameters.Add("Mitarbeiter", AppSettings.WDUserName)

            Dim _dbData As DataSet
            _dbData = _dataAccess.DBSelectDS("Tat", strSQL, colParameters)

            'den Datensatz durchgehen und die Objekte füllen bzw. als neue Liste hinzufügen
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                Dim newProjekt As New Projekt

                ' The active variant number is read before branching, so the variant loop below
                ' can mark it.
                Dim intAktiveVariante As Integer = DataAccess.CInt(_dbDataRow("AktVariante"))

                newProjekt.PrjNr = DataAccess.CStr(_dbDataRow("ProjektNr"))
                newProjekt.SetErinnerungsart(DataAccess.CInt(_dbDataRow("Erinnerungsart")))
                newProjekt.Bearbeiter = DataAccess.CStr(_dbDataRow("Mitarbeiter"))
                ' Maintenance reminders take their date from WartungFolgeDatum; all others use the
                ' reminder's own Datum.
                If newProjekt.Erinnerungsart = Projekt.ePrjErinnerungsart.Wartung Then
                    If _dbDataRow("WartungFolgeDatum").ToString.Length > 0 Then
                        newProjekt.Datum = If(DataAccess.CDate(_dbDataRow("WartungFolgeDatum")), New Date(1900, 1, 1))
                    End If
                    newProjekt.WartungsProjekt = DataAccess.CBool(_dbDataRow("WartungsProjekt"))
                    newProjekt.WartungsIntervall = DataAccess.CInt(_dbDataRow("WartungsIntervall"))
                    newProjekt.WartungPrjNr = DataAccess.CStr(_dbDataRow("WartungPrjNr"))
                Else
                    If _dbDataRow("Datum").ToString.Length > 0 Then
                        newProjekt.Datum = If(DataAccess.CDate(_dbDataRow("Datum")), New Date(1900, 1, 1))
                    End If
                End If

                ' A false Reparatur flag, which DataAccess.CBool also returns for a missing value,
                ' reads the project columns. True reads the R-prefixed repair aliases.
                If DataAccess.CBool(_dbDataRow("Reparatur")) = False Then
                    'Projekt
                    newProjekt.PrjBestellzeichen = DataAccess.CStr(_dbDataRow("Bestellzeichen"))
                    newProjekt.PrjKunde = New Kunde(_dbDataRow("HNr").ToString, _dbDataRow("HName1").ToString, "",
                                                                    _dbDataRow("HStrasse").ToString, _dbDataRow("HPLZ").ToString, _dbDataRow("HOrt").ToString, _dbDataRow("HTelefon").ToString, "", _dbDataRow("HMobil").ToString)
                    newProjekt.Kennzeichen = Projekt.PrjKennzeichen.Projekt
                    If _dbDataRow("Soll_StdProjekt").ToString.Length > 0 Then
                        newProjekt.Projektstunden = DataAccess.CDbl(_dbDataRow("Soll_StdProjekt"))
                    End If
                    newProjekt.PrjSuchbegriff = DataAccess.CStr(_dbDataRow("PrjSuchbegriff"))
                    newProjekt.PrjSachbearbeiter = DataAccess.CStr(_dbDataRow("Sachbearbeiter"))
                    If _dbDataRow("Endwert").ToString.Length > 0 Then
                        newProjekt.PrjAngebotssumme = DataAccess.CDbl(_dbDataRow("Endwert"))
                    End If

                    'Projektvarianten
                    ' Jedes Projekt kann mehrere Projektvarianten haben. Die Variante 0 ist die Hauptvariante
                    Dim strSQL1 = "SELECT Nr, Bezeichnung FROM " & _dataAccess.GetTableName("Projek", "Varianten") &
                                         " WHERE PrjNr=@PrjNr ORDER By Nr"
                    Dim cmdParameters As New Dictionary(Of String, Object)
                    cmdParameters.Add("PrjNr", DataAccess.CStr(_dbDataRow("ProjektNr")))
                    Dim _dbData1 As DataSet = _dataAccess.DBSelectDS("Projek", strSQL1, cmdParameters)
                    Dim strPrjVarianten As String = ""
                    Dim strPrjVariantenLangtext As String = ""
                    ' Variant texts are built only when there are at least two variants. The short
                    ' text joins names with commas; the long text puts one per line and marks the
                    ' active one. Example: variants Basis (0) and Alt (1) with AktVariante 1 give
                    ' "Basis,Alt" and "Basis", then "Alt (*)".
                    If _dbData1.Tables(0).Rows.Count > 1 Then
                        For Each _dbDataRow1 As DataRow In _dbData1.Tables(0).Rows
                            If strPrjVarianten.Length > 0 Then strPrjVarianten += ","
                            strPrjVarianten += DataAccess.CStr(_dbDataRow1("Bezeichnung"))
                            strPrjVariantenLangtext += DataAccess.CStr(_dbDataRow1("Bezeichnung"))
                            If DataAccess.CInt(_dbDataRow1("Nr")) = intAktiveVariante Then
                                strPrjVariantenLangtext += " (*)"
                            End If
                            strPrjVariantenLangtext += vbCrLf
                        Next
                    End If
                    _dbData1 = Nothing
                    ' With one variant or none the long text becomes "keine", while the short text
                    ' stays empty.
                    If String.IsNullOrEmpty(strPrjVariantenLangtext) Then strPrjVariantenLangtext = "keine"
                    newProjekt.PrjVarianten = strPrjVarianten
                    newProjekt.PrjVariantenLangtext = strPrjVariantenLangtext

                    ' Only the text before the first "|" is kept, e.g. "Auftrag|intern" becomes
                    ' "Auftrag". IndexOf > 0 means a status starting with "|" is kept whole.
                    If _dbDataRow("Status").ToString.IndexOf("|") > 0 Then
                        newProjekt.PrjStatus = _dbDataRow("Status").ToString.Substring(0, _dbDataRow("Status").ToString.IndexOf("|"))
                    Else
                        newProjekt.PrjStatus = DataAccess.CStr(_dbDataRow("Status"))
                    End If

                Else
                    'Reparatur
                    newProjekt.PrjBestellzeichen = DataAccess.CStr(_dbDataRow("RBestellzeichen"))
                    newProjekt.PrjKunde = New Kunde(_dbDataRow("RHNr").ToString, _dbDataRow("RHName1").ToString, "",
                                                                            _dbDataRow("RHStrasse").ToString, _dbDataRow("RHPLZ").ToString, _dbDataRow("RHOrt").ToString, _dbDataRow("RHTelefon").ToString, "", "")
                    newProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur
                    newProjekt.PrjSuchbegriff = DataAccess.CStr(_dbDataRow("RepSuchbegriff"))
                    newProjekt.PrjSachbearbeiter = DataAccess.CStr(_dbDataRow("RSachbearbeiter"))
                    If _dbDataRow("REndwert").ToString.Length > 0 Then
                        newProjekt.PrjAngebotssumme = DataAccess.CDbl(_dbDataRow("REndwert"))
                    End If
                    If _dbDataRow("RStatus").ToString.IndexOf("|") > 0 Then
                        newProjekt.PrjStatus = _dbDataRow("RStatus").ToString.Substring(0, _dbDataRow("RStatus").ToString.IndexOf("|"))
                    Else
                        newProjekt.PrjStatus = DataAccess.CStr(_dbDataRow("RStatus")) & ""
                    End If
                End If

                'Jetzt noch den Erinnerungssatz in die Liste hinzufügen, falls entweder wir alle anzeigen wollen oder wr nur unsere Projekte
                If AppSettings.DispPrjSBOnly Then
                    ' When DispPrjSBOnly is set, a project appears only if its Sachbearbeiter
                    ' equals the user name exactly, case included.
                    If AppSettings.WDUserName = newProjekt.PrjSachbearbeiter Then
                        liste.Liste.Add(newProjekt)
                    End If
                Else
                    liste.Liste.Add(newProjekt)
                End If

            Next

            ' Maintenance lists sort by WartungPrjNr and all others by PrjNr; the sorted copy then
            ' replaces the container contents.
            Dim listSortiert = liste.Liste.ToList()
            If pbolWartungenLaden Then
                listSortiert.Sort(AddressOf Projekt.CompareByWartungPrjNr)
            Else
                listSortiert.Sort(AddressOf Projekt.CompareByPrjNr)
            End If
            liste.Liste.Clear()
            listSortiert.ForEach(Sub(p) liste.Liste.Add(p))

            _dbData = Nothing

            listerg = liste

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

        Return listerg

    End Function

    ''' <summary>
    ''' Deletes reminders of kinds 1 to 5 with optional date and employee filters, as in
    ''' ErinnerungenLoeschen. Afterwards it clears the Wiedervorlage field of every project and
    ''' repair whose kind-1 reminder was among those deleted.
    ''' </summary>
    Public Sub ProjekteLoeschen(pdatDatumVon As Date?, pdatDatumBis As Date?, pstrMitarbeiter As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim colParameters As New Dictionary(Of String, Object)
            ' This WHERE fragment and colParameters are shared by both SELECTs and the DELETE, so
            ' all three statements hit exactly the same reminder rows.
            Dim strSQL = " WHERE Erinnerungsart IN (1, 2, 3, 4, 5)"
            If pdatDatumVon.HasValue Then
                strSQL = strSQL & " AND [Datum] >= @DatumVon"
                colParameters.Add("DatumVon", pdatDatumVon.Value)
            End If
            If pdatDatumBis.HasValue Then
                strSQL = strSQL & " AND [Datum] <= @DatumBis"
                colParameters.Add("DatumBis", pdatDatumBis.Value)
            End If
            ' Nothing means no employee filter; an empty string also matches NULL, the same rule
            ' as in ErinnerungenLoeschen.
            If Not IsNothing(pstrMitarbeiter) Then
                strSQL = strSQL & " AND (Mitarbeiter = @Mitarbeiter" & If(String.IsNullOrEmpty(pstrMitarbeiter), " OR Mitarbeiter IS NULL)", ")")
                colParameters.Add("Mitarbeiter", pstrMitarbeiter)
            End If

            ' The Wiedervorlage numbers must be read before the DELETE, because that delete
            ' removes the very rows they come from. Reparatur NULL or 0 counts as a project, any
            ' other value as a repair.
            Dim strSQL1 As String = "SELECT DISTINCT ProjektNr FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") & strSQL & " AND Erinnerungsart = 1 AND (Reparatur IS NULL OR Reparatur = 0)"
            Dim _dbData As DataSet
            _dbData = _dataAccess.DBSelectDS("Tat", strSQL1, colParameters)
            Dim listPrjNrs As New List(Of String)
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                listPrjNrs.Add(DataAccess.CStr(_dbDataRow("ProjektNr")))
            Next

            strSQL1 = "SELECT DISTINCT ProjektNr FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") & strSQL & " AND Erinnerungsart = 1  AND Reparatur <> 0"
            _dbData = _dataAccess.DBSelectDS("Tat", strSQL1, colParameters)
            Dim listRepNrs As New List(Of String)
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                listRepNrs.Add(DataAccess.CStr(_dbDataRow("ProjektNr")))
            Next

            ' The DELETE reuses the parameter dictionary unchanged, which is why it is cleared
            ' only afterwards, when the UPDATE needs different names.
            Dim strSQL2 As String = "DELETE FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") & strSQL

            _dataAccess.DBNonQuery("Tat", strSQL2, colParameters)

            'jetzt die Projekte evt. updaten, um Wiedervorlagen zu löschen (setze Wiedervorlage auf Null)
            If listPrjNrs.Count > 0 Then
                ' One numbered parameter per project number, joined with OR. Three numbers give
                ' "(PrjNr = @PrjNr1 OR PrjNr = @PrjNr2 OR PrjNr = @PrjNr3)", and the loop binds
                ' @PrjNr1 to the first list entry.
                strSQL1 = "UPDATE " & _dataAccess.GetTableName("Projek", "Vormaske") &
                        " SET Wiedervorlage=NULL WHERE (" &
                        String.Join(" OR ", Enumerable.Range(1, listPrjNrs.Count).Select(Function(x) $"PrjNr = @PrjNr{x}")) & ")"
                colParameters.Clear()
                For i As Integer = 1 To listPrjNrs.Count
                    colParameters.Add("PrjNr" & i, listPrjNrs(i - 1))
                Next
                _dataAccess.DBNonQuery("Projek", strSQL1, colParameters)
            End If

            'jetzt die Reparaturen evt. updaten, um Wiedervorlagen zu löschen (setze Wiedervorlage auf Null)
            If listRepNrs.Count > 0 Then
                strSQL1 = "UPDATE " & _dataAccess.GetTableName("Repara", "Vormaske") &
                        " SET Wiedervorlage=NULL WHERE (" & String.Join(" OR ", Enumerable.Range(1, listRepNrs.Count).Select(Function(x) $"RepNr = @RepNr{x}")) & ")"
                colParameters.Clear()
                For i As Integer = 1 To listRepNrs.Count
                    colParameters.Add("RepNr" & i, listRepNrs(i - 1))
                Next
                _dataAccess.DBNonQuery("Repara", strSQL1, colParameters)
            End If

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the reminder of this project or repair for its current reminder kind. Only for kind
    ''' Wiedervorlage does it also clear the Wiedervorlage field in the header table.
    ''' </summary>
    Public Sub ProjektLoeschen(pProjekt As Projekt, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim strSQL As String = "DELETE FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") & " "
            strSQL = strSQL & "WHERE ProjektNr=@ProjektNr "
            strSQL = strSQL & "AND Erinnerungsart = @Erinnerungsart"
            ' For a project, Reparatur NULL is accepted explicitly, so rows without the flag are
            ' matched like rows with false.
            strSQL = strSQL & " AND (Reparatur " & If(pProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "= @TRUE", "<> @TRUE OR Reparatur IS NULL") & ")"
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("ProjektNr", pProjekt.PrjNr)
            colParameters.Add("Erinnerungsart", CInt(pProjekt.Erinnerungsart))
            colParameters.Add("TRUE", True)
            _dataAccess.DBNonQuery("Tat", strSQL, colParameters)

            'wenn das Projekt jetzt von der Wiedervorlage gelöscht wurde, dann ist die Wiedervorlage weg, andernfalls bleibt sie bestehen
            If pProjekt.Erinnerungsart = Projekt.ePrjErinnerungsart.Wiedervorlage Then
                ' Other reminder kinds do not touch the header table, because for them the
                ' Wiedervorlage date stays valid.
                Dim strTable As String = If(pProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "Repara", "Projek")
                Dim strPrjKey As String = If(pProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "Rep", "Prj")
                strSQL = "UPDATE " & _dataAccess.GetFullTableName(strTable, "Vormaske") & " SET Wiedervorlage=NULL WHERE " & strPrjKey & "Nr=@ProjektNr"
                colParameters.Clear()
                colParameters.Add("ProjektNr", pProjekt.PrjNr)
                _dataAccess.DBNonQuery(strTable, strSQL, colParameters)

            End If

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sets a new date on every reminder that matches the project number, reminder kind and
    ''' Reparatur flag; all such rows move together.
    ''' </summary>
    Public Sub ProjektVerschieben(pProjekt As Projekt, pDatum As Date, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            Dim strSQL As String = "UPDATE " & _dataAccess.GetTableName("Tat", "Erinnerungen") & " SET Datum = @Datum WHERE ProjektNr = @ProjektNr AND Erinnerungsart = @Erinnerungsart" &
                    " AND (Reparatur " & If(pProjekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "= @TRUE", "<> @TRUE OR Reparatur IS NULL") & ")"
            Dim colParameters As New Dictionary(Of String, Object)
            colParameters.Add("Datum", pDatum)
            colParameters.Add("ProjektNr", pProjekt.PrjNr)
            colParameters.Add("Erinnerungsart", CInt(pProjekt.Erinnerungsart))
            colParameters.Add("TRUE", True)
            _dataAccess.DBNonQuery("Tat", strSQL, colParameters)

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes maintenance reminders (kind 7) of projects. The optional date range applies to the
    ''' project's WartungFolgeDatum, not to the reminder date, and the employee filter follows the
    ''' same Nothing/empty rule as the other delete methods.
    ''' </summary>
    Public Sub WartungenLoeschen(pdatDatumVon As Date?, pdatDatumBis As Date?, pstrMitarbeiter As String, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim _dataAccess = AppSettings.DataAccess

            'erst einmal die Liste der auszulösenden Wartungen anhand der gegebenen Parameter ermitteln
            Dim colParameters = New Dictionary(Of String, Object)
            ' The filter depends on Vormaske2 through a join, so the matching TatNr values are
            ' collected first. The DELETE then targets them by number.
            Dim strSQLSelect As String = "SELECT e.TatNr FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") & " e INNER JOIN " & _dataAccess.GetTableName("Projek", "Vormaske2") & " p2 ON e.ProjektNr = p2.PrjNr2 " &
                    " WHERE e.Erinnerungsart = 7 AND (e.Reparatur IS NULL OR e.Reparatur = 0)"
            ' Each optional filter appends its own condition and parameter; with none given, every
            ' project maintenance reminder is selected.
            If pdatDatumVon.HasValue Then
                strSQLSelect &= " AND p2.WartungFolgeDatum >= @DatumVon"
                colParameters.Add("DatumVon", pdatDatumVon.Value)
            End If
            If pdatDatumBis.HasValue Then
                strSQLSelect &= " AND p2.WartungFolgeDatum <= @DatumBis"
                colParameters.Add("DatumBis", pdatDatumBis.Value)
            End If
            If Not IsNothing(pstrMitarbeiter) Then
                strSQLSelect &= " AND (e.Mitarbeiter = @Mitarbeiter" & If(String.IsNullOrEmpty(pstrMitarbeiter), " OR e.Mitarbeiter IS NULL)", ")")
                colParameters.Add("Mitarbeiter", pstrMitarbeiter)
            End If
            Dim _dbData = _dataAccess.DBSelectDS("Tat", strSQLSelect, colParameters)
            Dim listTatNr As New List(Of String)
            For Each _dbDataRow As DataRow In _dbData.Tables(0).Rows
                listTatNr.Add(DataAccess.CStr(_dbDataRow("TatNr")))
            Next
            ' Nothing is deleted when no TatNr matched; otherwise one numbered parameter per TatNr
            ' is bound, as in ProjekteLoeschen.
            If listTatNr.Count > 0 Then
                Dim strDeleteSQL As String = "DELETE FROM " & _dataAccess.GetTableName("Tat", "Erinnerungen") &
                    " WHERE (" & String.Join(" OR ", Enumerable.Range(1, listTatNr.Count).Select(Function(x) $"TatNr = @TatNr{x}")) & ")"
                colParameters.Clear()
                For i As Integer = 1 To listTatNr.Count
                    colParameters.Add("TatNr" & i, listTatNr(i - 1))
                Next
                _dataAccess.DBNonQuery("Tat", strDeleteSQL, colParameters)
            End If

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
        End Try

    End Sub

#End Region

#Region "Proj-/Rep-Vormaske"

    ''' <summary>
    ''' Resolves mixed order keys into project and repair header records. Only number and search
    ''' term are requested. The result lists repairs first and then projects, each group in
    ''' descending number order.
    ''' </summary>
    Public Function PrjRepAuftraegeLaden(plisAuftragKeys As List(Of String)) As List(Of IVormaske)

        Dim repoPrjVormaske As New PrjVormaskeRepository(AppSettings.DataAccess)
        repoPrjVormaske.PropertiesFilter.Add("PrjNr")
        repoPrjVormaske.PropertiesFilter.Add("PrjSuchbegriff")
        Dim repoRepVormaske As New RepVormaskeRepository(AppSettings.DataAccess)
        repoRepVormaske.PropertiesFilter.Add("RepNr")
        repoRepVormaske.PropertiesFilter.Add("RepSuchbegriff")

        ' Keys starting with "R" become repair numbers and keys starting with "P" project numbers,
        ' minus the prefix: "R1234" gives repair "1234". Empty keys and other prefixes are
        ' dropped.
        Dim listRepKeys = plisAuftragKeys.Where(Function(x) Not String.IsNullOrEmpty(x) AndAlso x.StartsWith("R")).Select(Function(x) x.Substring(1)).ToList
        Dim listPrjKeys = plisAuftragKeys.Where(Function(x) Not String.IsNullOrEmpty(x) AndAlso x.StartsWith("P")).Select(Function(x) x.Substring(1)).ToList
        Dim listRepVormaskeList = repoRepVormaske.GetListByRepNrList(listRepKeys, "")
        Dim listPrjVormaskeList = repoPrjVormaske.GetListByPrjNrList(listPrjKeys, "")
        ' A Nothing result from a repository is replaced by an empty list before sorting, so an
        ' empty key list or a failed lookup still yields a list.
        listRepVormaskeList = If(listRepVormaskeList, New List(Of RepVormaske)).OrderByDescending(Function(x) x.PrjRepNr).ToList
        listPrjVormaskeList = If(listPrjVormaskeList, New List(Of PrjVormaske)).OrderByDescending(Function(x) x.PrjRepNr).ToList

        ' Both record types implement IVormaske, so one list can hold repairs and projects side by
        ' side.
        Dim list As New List(Of IVormaske)
        list.AddRange(listRepVormaskeList)
        list.AddRange(listPrjVormaskeList)

        Return list

    End Function

#End Region

#Region "Velvelor"

    ''' <summary>
    ''' Returns all Passwd users from the repository. On an exception it returns an empty list with
    ''' the error text; on a reported repository error it passes on whatever the repository
    ''' returned.
    ''' </summary>
    Public Function VelvelorBenutzerLaden(ByRef prefstrErrMsg As String) As List(Of VelvelorPasswd)
        prefstrErrMsg = ""
        Try
            Dim repo As New VelvelorPasswdRepository(AppSettings.DataAccess)
            Return repo.GetList(prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex)
            Return New List(Of VelvelorPasswd)
        End Try

    End Function

#End Region


End Class
End Namespace
