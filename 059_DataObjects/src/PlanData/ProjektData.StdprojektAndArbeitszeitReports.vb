' Builds two report data sets from the planning and payroll tables. Each one runs SQL through
' SqlClient and maps the rows onto report objects. The weekly function groups standard-project
' bookings by project name. It sorts each booked employee, vehicle or machine into a
' Monday-to-Saturday list, resolving display names through the lists cached on AppSettings. The
' monthly function turns payroll rows into one entry per nonzero hour slot, then appends absence
' entries from the planning table, then pads every employee seen with blank entries for days 1 to
' 31. Both open a fresh connection per query, close it right after filling the DataSet, and return
' an empty list on any exception.
Imports Common.VB.Dialogs
Imports CommonPlanBZP.Classes
Imports DataObjects
Imports System.Windows

Namespace PlanData
Public Class ProjektData

    ''' <summary>
    ''' The window runs from pdatStart through pdatStart plus six days, inclusive, so a Monday start
    ''' covers up to the following Sunday. Only planning rows whose PrjNr equals '99999999' and that
    ''' join to a standard project are read.
    ''' </summary>
    Public Shared Function GetDataReportArbeitseinteilungWocheStdprojekte(pdatStart As Date) As List(Of DataObjectArbeitseinteilungWoche)
        Dim anwesenheitsliste As New List(Of DataObjectArbeitseinteilungWoche)

        Dim sqlQuery As String
        ' Ordering by StdPrjIndex and then Datum means that within each day list the resources
        ' appear in the order their rows were read.
        sqlQuery = "SELECT Plan_Projektdaten.PrjNr, Plan_Projektdaten.Nummer, Plan_Projektdaten.FM_Index, Plan_Projektdaten.Typ, Plan_Projektdaten.Reparatur, Plan_Projektdaten.Datum, Plan_Projektdaten.GUID, Plan_BZP_ProjekteStandard.Bezeichnung" &
                     " FROM Plan_Projektdaten INNER JOIN Plan_BZP_ProjekteStandard ON Plan_Projektdaten.StdPrjIndex = Plan_BZP_ProjekteStandard.StdPrjIndex" &
                     " WHERE (Plan_Projektdaten.Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Plan_Projektdaten.Datum <= '" & DateAdd(DateInterval.Day, 6, pdatStart).ToString("dd.MM.yyyy") & "') AND (Plan_Projektdaten.PrjNr = '99999999') ORDER BY Plan_Projektdaten.StdPrjIndex, Plan_Projektdaten.Datum"


        Dim ds As New DataSet
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Try
            sqlConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlCommand As New SqlClient.SqlCommand(sqlQuery, sqlConnection)
            Dim adp As New SqlClient.SqlDataAdapter
            sqlConnection.Open()

            adp.SelectCommand = sqlCommand
            adp.Fill(ds)

            sqlConnection.Close()
            ' Because the variable is cleared after Close, the Finally block only disposes a
            ' connection when an exception occurred before this point.
            sqlConnection = Nothing

            For Each dr As DataRow In ds.Tables(0).Rows
                Dim stdprjBez As String = CStr(dr("Bezeichnung"))
                ' Entries are keyed by Bezeichnung, not by StdPrjIndex, so two standard projects
                ' with the same name share one entry.
                If IsNothing(anwesenheitsliste.Find(Function(o As DataObjectArbeitseinteilungWoche) o.Name = stdprjBez)) Then
                    anwesenheitsliste.Add(New DataObjectArbeitseinteilungWoche With {
                                                                .Name = stdprjBez, .Suchbegriff = String.Empty,
                                                                    .ResourcenMo = New List(Of String), .ResourcenDi = New List(Of String), .ResourcenMi = New List(Of String), .ResourcenDo = New List(Of String), .ResourcenFr = New List(Of String), .ResourcenSa = New List(Of String)
                                                                    })
                End If
                ' The entry is looked up again so that a just-created entry and an existing one
                ' are handled by the same code below.
                Dim einteilungswoche As DataObjectArbeitseinteilungWoche = anwesenheitsliste.Find(Function(o) o.Name = stdprjBez)

                Dim resourceStr As String = String.Empty
                ' A Typ value that matches none of the three cases leaves resourceStr empty.
                Select Case dr("Typ")
                    Case ResourceTyp.Mitarbeiter
                        Dim ma As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(ma1) ma1.RecordNr = dr("FM_Index"))

                        If Not IsNothing(ma) Then
                            resourceStr = ma.Name1
                        End If
                    Case ResourceTyp.Fahrzeug
                        Dim vhcl As DataObjectFahrzeugMaschine = AppSettings.Fahrzeuge.Find(Function(fz) fz.FM_Index = dr("FM_Index"))
                        If Not IsNothing(vhcl) Then
                            resourceStr = vhcl.Bezeichnung
                        End If
                    Case ResourceTyp.Maschine
                        Dim mach As DataObjectFahrzeugMaschine = AppSettings.Maschinen.Find(Function(m) m.FM_Index = dr("FM_Index"))
                        If Not IsNothing(mach) Then
                            resourceStr = mach.Bezeichnung
                        End If
                End Select
                ' Rows whose resource cannot be resolved in the cached lists are skipped entirely.
                ' The same resource booked twice on one day is listed twice.
                If Not String.IsNullOrEmpty(resourceStr) Then
                    ' With vbSunday as first day, Weekday numbers Sunday as 1 through Saturday as
                    ' 7. Days 2 to 7 therefore map to Mo to Sa, and Sunday rows have no case and
                    ' are dropped; for example, a Wednesday gives 4 and goes to ResourcenMi.
                    Select Case Weekday(dr("Datum"), vbSunday)
                        Case 2
                            einteilungswoche.ResourcenMo.Add(resourceStr)
                        Case 3
                            einteilungswoche.ResourcenDi.Add(resourceStr)
                        Case 4
                            einteilungswoche.ResourcenMi.Add(resourceStr)
                        Case 5
                            einteilungswoche.ResourcenDo.Add(resourceStr)
                        Case 6
                            einteilungswoche.ResourcenFr.Add(resourceStr)
                        Case 7
                            einteilungswoche.ResourcenSa.Add(resourceStr)
                    End Select
                End If
            Next

            Return anwesenheitsliste
        Catch ex As Exception
            ' Any failure, such as connection, cast or missing column, yields an empty list
            ' without showing a message, unlike the monthly report.
            Return New List(Of DataObjectArbeitseinteilungWoche)
        Finally
            If sqlConnection IsNot Nothing Then sqlConnection.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' The range runs from pdatStart to the date returned by GetDatumLetzterTagMonat for it, so a
    ''' mid-month start covers only the rest of that month. Passing Nothing for pMitarbeiterSelected
    ''' includes every employee.
    ''' </summary>
    Public Shared Function GetDataReportDokumentationArbeitszeit(pdatStart As Date, pMitarbeiterSelected As DataObjectMitarbeiter) As List(Of DataObjectDokumentationArbeitszeit)
        Dim listArbeitszeit As New List(Of DataObjectDokumentationArbeitszeit)

        Dim sqlQuery As String
        sqlQuery = "SELECT Nachka_Lohnwerte.*, SMitarb_Stammdaten.Name1, SMitarb_Stammdaten.Nummer" &
                     " FROM Nachka_Lohnwerte INNER JOIN SMitarb_Stammdaten ON Nachka_Lohnwerte.MitarbeiterRecNr = SMitarb_Stammdaten.RecordNr" &
                     " WHERE (Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Datum <= '" & Common.VB.Classes.DateTimeFunctions.GetDatumLetzterTagMonat(pdatStart).ToString("dd.MM.yyyy") & "')"
        If Not IsNothing(pMitarbeiterSelected) Then
            ' The payroll query filters on the numeric RecordNr, while the absence query further
            ' down filters on the Nummer string.
            sqlQuery = sqlQuery & " AND (MitarbeiterRecNr = " & pMitarbeiterSelected.RecordNr.ToString() & ")"
        End If
        sqlQuery = sqlQuery & " ORDER BY MitarbeiterRecNr, Datum"

        Dim ds As New DataSet
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Try
            sqlConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlCommand As New SqlClient.SqlCommand(sqlQuery, sqlConnection)
            Dim adp As New SqlClient.SqlDataAdapter
            sqlConnection.Open()

            adp.SelectCommand = sqlCommand
            Dim adpRet As Integer = adp.Fill(ds)

            sqlConnection.Close()
            sqlConnection = Nothing

            ' With no payroll rows the function returns at once, so absences in that range are not
            ' queried at all.
            If adpRet = 0 Then
                Return New List(Of DataObjectDokumentationArbeitszeit)
            End If

            ' These two lists are parallel: listMitNames(i) is the name for listMitarbeiter(i).
            ' They are always added to together so the indices stay aligned for the padding loop.
            Dim listMitarbeiter As New List(Of String)
            Dim listMitNames As New List(Of String)

            For Each dr As DataRow In ds.Tables(0).Rows
                Dim Nummer As String = CStr(dr("Nummer"))
                Dim Name1 As String = CStr(dr("Name1"))

                If listMitarbeiter.IndexOf(Nummer) < 0 Then
                    listMitarbeiter.Add(Nummer)
                    listMitNames.Add(Name1)
                End If

                ' Only the day of the month is kept, so entries are identified by employee number
                ' plus day.
                Dim TagesNr As Integer = DatePart(DateInterval.Day, dr("Datum"))
                ' Each payroll row holds ten slots, Stunden_n with a matching LohnartRecNr_n, and
                ' every slot above zero becomes its own entry sharing the row's times and
                ' activity. For example, Stunden_1 = 8 and Stunden_3 = 1.5 produce two entries for
                ' that day.
                For z As Integer = 1 To 10
                    If dr("Stunden_" & z.ToString()) > 0 Then

                        'Beginn und Ende ermitteln
                        Dim ZeitKommt As String = String.Empty
                        Dim ZeitGeht As String = String.Empty
                        Dim Taetigkeit As String
                        Dim Taetigkeit2 As String
                        If Not IsDBNull(dr("ZeitKommt")) Then ZeitKommt = CDate(dr("ZeitKommt")).ToString("HH:mm")
                        If Not IsDBNull(dr("ZeitGeht")) Then ZeitGeht = CDate(dr("ZeitGeht")).ToString("HH:mm")
                        ' Both times at midnight are treated as no time recorded. A single 00:00
                        ' value is kept.
                        If ZeitKommt = "00:00" AndAlso ZeitGeht = "00:00" Then
                            ZeitKommt = String.Empty
                            ZeitGeht = String.Empty
                        End If

                        Dim LohnartRecNr As Integer = dr("LohnartRecNr_" & z.ToString())
                        Dim Lohnart As String = String.Empty
                        ' An unknown wage type number leaves the wage type text empty.
                        Dim LohnartObj As DataObjectLohnart = AppSettings.Lohnarten.FirstOrDefault(Function(o) o.RecordNr = LohnartRecNr)
                        If Not IsNothing(LohnartObj) Then Lohnart = LohnartObj.Bezeichnung
                        Taetigkeit = IIf(IsDBNull(dr("Taetigkeit")), String.Empty, dr("Taetigkeit").ToString)
                        Taetigkeit2 = IIf(IsDBNull(dr("Taetigkeit2")), String.Empty, dr("Taetigkeit2").ToString)

                        ' Taetigkeit2 only fills in when Taetigkeit is empty. If Taetigkeit2 is
                        ' "+", the remark then becomes "+".
                        If String.IsNullOrEmpty(Taetigkeit) AndAlso Not String.IsNullOrEmpty(Taetigkeit2) Then Taetigkeit = Taetigkeit2
                        If Taetigkeit2.Trim = "+" AndAlso Not IsDBNull(dr("ImpoZeitApp")) Then  'Bei Zeitimport aus App Zeiten nicht angeben
                            If CBool(dr("ImpoZeitApp")) = True Then
                                ZeitKommt = String.Empty
                                ZeitGeht = String.Empty
                            End If

                        End If

                        ' StdPrj is not set for payroll entries; only absence and filler entries
                        ' assign it.
                        listArbeitszeit.Add(New DataObjectDokumentationArbeitszeit With {
                                                .Nummer = Nummer, .Name = Name1,
                                                .Tag = TagesNr, .ZeitKommt = ZeitKommt, .ZeitGeht = ZeitGeht,
                                                     .ZeitArt = String.Empty, .LohnArt = Lohnart,
                                                .Stunden = dr("Stunden_" & z.ToString), .Bemerkung = Taetigkeit
                                            })

                    End If

                Next


            Next
            'Abwesenheiten aus Planungsdatenbank ermitteln
            sqlQuery = "SELECT Plan_Projektdaten.PrjNr, Plan_Projektdaten.Datum, Plan_Projektdaten.FM_Index, Plan_Projektdaten.Nummer, Plan_Projektdaten.StdPrjIndex, Plan_BZP_ProjekteStandard.Bezeichnung AS StdPrjBez, Plan_BZP_ProjekteStandard.KurzBezeichnung AS StdPrjKurzBez" &
                         " FROM Plan_Projektdaten INNER JOIN Plan_BZP_ProjekteStandard ON Plan_Projektdaten.StdPrjIndex = Plan_BZP_ProjekteStandard.StdPrjIndex" &
                         " WHERE (Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Datum <= '" & Common.VB.Classes.DateTimeFunctions.GetDatumLetzterTagMonat(pdatStart).ToString("dd.MM.yyyy") & "') AND (PrjNr = '99999999')"
            If Not IsNothing(pMitarbeiterSelected) Then
                ' The employee number is passed as a parameter here, while the date bounds are
                ' still embedded as dd.MM.yyyy text.
                sqlQuery = sqlQuery & " AND (Nummer = @Nummer)"

            End If

            ds = Nothing

            ' A new DataSet, connection, command and adapter are used for the second query; the
            ' earlier command and adapter variables are reassigned.
            ds = New DataSet
            sqlConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlCommand = New SqlClient.SqlCommand(sqlQuery, sqlConnection)
            If Not IsNothing(pMitarbeiterSelected) Then
                sqlCommand.Parameters.AddWithValue("@Nummer", pMitarbeiterSelected.Nummer.ToString())
            End If
            adp = New SqlClient.SqlDataAdapter
            sqlConnection.Open()

            adp.SelectCommand = sqlCommand
            adp.Fill(ds)

            sqlConnection.Close()
            sqlConnection = Nothing
            For Each dr As DataRow In ds.Tables(0).Rows
                Dim TagesNr As Integer = DatePart(DateInterval.Day, dr("Datum"))
                Dim MaNummer As String = IIf(IsDBNull(dr("Nummer")), String.Empty, dr("Nummer"))
                Dim AbwesenheitSTD As String = IIf(IsDBNull(dr("StdPrjKurzBez")), String.Empty, dr("StdPrjKurzBez"))
                Dim AbwesenheitBez As String = IIf(IsDBNull(dr("StdPrjBez")), String.Empty, dr("StdPrjBez"))

                ' Absences are kept only when their Nummer matches an employee in
                ' AppSettings.Mitarbeiter. Such an employee is added to the padding lists even
                ' without payroll rows in the range.
                Dim gefunden As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(mmm) mmm.Nummer = MaNummer)
                If Not IsNothing(gefunden) Then
                    If listMitarbeiter.IndexOf(MaNummer) < 0 Then
                        listMitarbeiter.Add(MaNummer)
                        listMitNames.Add(gefunden.Name1)
                    End If

                    ' Absence entries carry zero hours and no times. The standard project's long
                    ' name goes into Bemerkung and its short name into StdPrj.
                    listArbeitszeit.Add(New DataObjectDokumentationArbeitszeit With {
                                                .Nummer = dr("Nummer"), .Name = gefunden.Name1,
                                                .Tag = TagesNr, .ZeitKommt = String.Empty, .ZeitGeht = String.Empty,
                                                     .ZeitArt = String.Empty, .LohnArt = String.Empty,
                                                     .Bemerkung = AbwesenheitBez, .StdPrj = AbwesenheitSTD,
                                                .Stunden = 0
                                            })
                End If

            Next

            ' Every listed employee gets a blank entry for each day 1 to 31 that has no entry yet.
            ' This is independent of month length, so a 30-day month also gets day 31, and a
            ' mid-month start also gets the earlier days. These entries are appended at the end,
            ' so the returned list is not sorted by day.
            For m As Integer = 0 To listMitarbeiter.Count - 1
                For t As Integer = 1 To 31
                    ' Find scans the whole list, so the padding work grows with employees times 31
                    ' times the list length.
                    If IsNothing(listArbeitszeit.Find(Function(o) o.Nummer = listMitarbeiter(m) AndAlso o.Tag = t)) Then
                        listArbeitszeit.Add(New DataObjectDokumentationArbeitszeit With {
                            .Nummer = listMitarbeiter(m), .Name = listMitNames(m), .Tag = t,
                            .ZeitKommt = String.Empty, .ZeitGeht = String.Empty, .ZeitArt = String.Empty, .LohnArt = String.Empty, .Bemerkung = String.Empty, .StdPrj = String.Empty,
                            .Stunden = 0
                            })
                    End If

                Next
            Next

            Return listArbeitszeit
        Catch ex As Exception
            ' Unlike the weekly report, the error is shown in a dialog before the empty list is
            ' returned.
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of DataObjectDokumentationArbeitszeit)
        Finally
            If sqlConnection IsNot Nothing Then sqlConnection.Dispose()
        End Try

    End Function


End Class
End Namespace
