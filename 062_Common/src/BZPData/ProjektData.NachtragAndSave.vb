' Shared helpers of ProjektData read names from the in-memory AppSettings lists and read and write
' the project planning tables over SqlClient. CheckNachtrag finds the supplement keys of a
' project's type-1 "N" positions that are not yet in the semicolon list stored in
' Plan_BZP_Projekte.NachtragSchlüssel. InsertBauphaseNachtrag takes such keys, turns the labour
' minutes behind each key into a new phase with resource rows, and then appends the key through
' GetDataNachtragSchlüssel so that CheckNachtrag no longer reports it. SetDataProjekt rewrites a
' project's phases from AppSettings.ProjektÜbersichtBauphasen and rebuilds their resources. Each
' method opens its own connection, and most catch errors, show them with CdMsgBox.ShowErr and
' return an empty or Nothing result.
Imports System.Collections.Generic
Imports DataObjects
Imports CommonPlanBZP
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Telerik.Windows.Data
Imports CommonPlanBZP.Classes
Imports Common.VB.Dialogs
Imports System.Windows

Namespace BZPData

Partial Public Class ProjektData

    ''' <summary>
    ''' Scans AppSettings.Maschinen in order and returns the Bezeichnung of the first machine whose
    ''' FM_Index matches; returns Nothing when none matches or the scan throws.
    ''' </summary>
    Public Shared Function GetMaschineBezeichnungFromFMIndex(pintFMIndex As Integer) As String
        Try
            For Each m In AppSettings.Maschinen
                If m.FM_Index = pintFMIndex Then
                    Return m.Bezeichnung
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Turns a semicolon list of employee numbers into their Name1 values, one per line, optionally
    ''' prefixed "1. ", "2. " and so on. Example with numbering: "3;x;7", where 3 and 7 are known,
    ''' gives "1. &lt;name of 3&gt;", a line break, then "2. &lt;name of 7&gt;". A Nothing argument
    ''' throws on Length, which is caught, so the result is "".
    ''' </summary>
    Public Shared Function GetMitarbeiterNachkalkNamen(pstrMitarbeiterNachkalk As String, Optional pbolNummerierung As Boolean = False) As String
        Try
            Dim Zeile As String = ""
            Dim lngLfdNr = 0

            If pstrMitarbeiterNachkalk.Length > 0 Then
                ' Split keeps empty entries, for example from "3;;7" or a trailing ";"; they fail
                ' TryParse and are skipped like any non-numeric text.
                Dim arySplit = pstrMitarbeiterNachkalk.Split(CChar(";"))
                For x = 0 To arySplit.GetUpperBound(0)
                    Dim Nummer As Integer
                    If Integer.TryParse(arySplit(x), Nummer) Then
                        Dim found As Boolean = False
                        For Each mit In AppSettings.Mitarbeiter
                            If mit.Nummer = Nummer Then
                                ' The counter only advances on a match, so skipped or unknown
                                ' numbers leave no gaps in the numbering.
                                lngLfdNr += 1
                                If pbolNummerierung Then
                                    Zeile &= lngLfdNr.ToString & ". "
                                End If
                                Zeile &= mit.Name1 & ControlChars.NewLine
                                found = True
                                ' Only the first employee with this number is used, but a number
                                ' listed twice in the input yields two lines.
                                Exit For
                            End If
                        Next
                    End If
                Next
                ' Removes the line break left after the last name; CR or LF at the very start of
                ' the text would also be removed.
                Zeile = Zeile.Trim(ControlChars.CrLf.ToCharArray)
            End If
            Return Zeile

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the latest Ende among the phases in AppSettings.ProjektÜbersichtBauphasen with this
    ''' PrjNr and Reparatur flag. 1 Jan 2000 is the starting value, so the result is Nothing when no
    ''' phase matches or when no matching phase ends after that date.
    ''' </summary>
    Public Shared Function GetProjektEnde(pstrPrjNr As String, pbolReparatur As Boolean) As Date?
        Dim dtmEnde As New Date(2000, 1, 1)

        Dim lstBauphasen = AppSettings.ProjektÜbersichtBauphasen.FindAll(Function(p) p.PrjNr = pstrPrjNr AndAlso p.Reparatur = pbolReparatur)
        For Each b In lstBauphasen
            If b.Ende > dtmEnde Then
                dtmEnde = b.Ende
            End If
        Next

        If dtmEnde = New Date(2000, 1, 1) Then
            Return Nothing
        Else
            Return dtmEnde
        End If
    End Function


    ''' <summary>
    ''' For each key, sums the labour minutes of the positions that follow the key's type-1 "N" row.
    ''' It books a new phase chained after the last phase, writes one Plan_Projektdaten row per
    ''' working day and slot, and then records the key. The return type is not declared; the result
    ''' is Nothing on success and an empty list after an error.
    ''' </summary>
    Public Shared Function InsertBauphaseNachtrag(pstrPrjNr As String, pstrNachtragSchlüssel As List(Of String))
        Dim cnn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        ' Upper limit for Personen when the computed day count is above 10.
        Dim MaxFC As Integer = 20
        Try
            cnn.Open()

            ' Rows are ordered by LfdNr because the scan below depends on position order: summing
            ' starts after the key row and stops at the next type-2 "N" row.
            Dim cmd As New SqlCommand("SELECT * FROM Projek_Position2 WHERE PrjNr = @PrjNr ORDER BY LfdNr", cnn)
            cmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
            Dim oda As New SqlDataAdapter(cmd)
            Dim ods As New DataSet
            Dim anz = oda.Fill(ods)

            For Each strNachtragSchlüssel In pstrNachtragSchlüssel
                Dim lngSumme As Long = 0

                ' Reset for every key, so each key is scanned from the first row of the same
                ' loaded table.
                Dim boolRelevant As Boolean = False
                For Each row As DataRow In ods.Tables(0).Rows
                    Dim lngLfdNr = CInt(row("LfdNr"))
                    '------------------------------------------------------------
                    ' Wenn ein Nachtrag dem Praktiker entspricht, kann er den
                    ' Leistungen zugeordnet werden
                    '------------------------------------------------------------
                    If row("PosArt") = "N" AndAlso row("Nachtragstyp") = 1 AndAlso row("Schluessel") = strNachtragSchlüssel Then
                        boolRelevant = True
                    End If
                    ' The key row itself is PosArt "N" and is not summed; every following non-"N"
                    ' row adds SollMenge × Lohnminuten, giving minutes.
                    If boolRelevant AndAlso row("PosArt").ToString <> "N" Then
                        lngSumme += row("SollMenge") * row("Lohnminuten")
                    End If
                    ' Summing stops at the first type-2 "N" row after the key. Without such a row,
                    ' every later non-"N" row up to the end of the table is summed, and further
                    ' type-1 rows do not stop it.
                    If CBool(boolRelevant And row("PosArt") = "N") AndAlso row("Nachtragstyp") = 2 Then
                        'hier ist der Zyklus bereits abgelaufen und die nächste Leistung wird aufgeführt
                        Exit For
                    End If
                Next
                ' A key with no positive sum gets no phase and is not appended, so it stays open.
                If lngSumme > 0 Then
                    ' Day count is the minutes divided by 60 and by the hours per day, rounded up.
                    ' Example: 1500 minutes at 8 hours per day is 3.125, so Truncate gives 3 and
                    ' the fractional part raises it to 4.
                    Dim Tage As Integer = CInt(Math.Truncate(lngSumme / 60 / AppSettings.ArbeitsstundenProTag))
                    If lngSumme / 60 / AppSettings.ArbeitsstundenProTag Mod 1 > 0 Then
                        Tage += 1
                    End If
                    Dim Personen As Integer = 0
                    Dim FahrzeugeMaschinen As Integer = 0

                    Dim strSQL As String = String.Empty
                    Dim strGuid1 As String = String.Empty
                    Dim lngMaxBauphase As Integer = 0
                    Dim cmd2 As SqlCommand

                    ' Maps the day count to Personen and FahrzeugeMaschinen. Personen is written
                    ' as the phase's Dauer and also sets the number of working days in the
                    ' resource loop; FahrzeugeMaschinen is written as Mitarbeiteranzahl and sets
                    ' the rows per day. Example: 4 days gives 2 and 2, so Aufwand is 4.
                    Select Case Tage
                        Case 0 To 1
                            Personen = 1
                            FahrzeugeMaschinen = 1
                        Case 2
                            Personen = 1
                            FahrzeugeMaschinen = 2
                        Case 3
                            Personen = 1
                            FahrzeugeMaschinen = 3
                        Case 4
                            Personen = 2
                            FahrzeugeMaschinen = 2
                        Case 5
                            Personen = 2
                            FahrzeugeMaschinen = 3
                            Tage = 6
                        Case 6
                            Personen = 2
                            FahrzeugeMaschinen = 3
                        Case 7
                            Personen = 2
                            FahrzeugeMaschinen = 4
                            Tage = 8
                        Case 8
                            Personen = 2
                            FahrzeugeMaschinen = 4
                        Case 9
                            Personen = 3
                            FahrzeugeMaschinen = 3
                        Case 10
                            Personen = 2
                            FahrzeugeMaschinen = 5
                        ' Above 10 days, CInt rounds Tage/5: 12 gives 2, 23 gives 5. The cap of 20
                        ' is reached from 103 days on, where 103/5 = 20.6 rounds to 21.
                        Case Is > 10
                            FahrzeugeMaschinen = 5
                            Personen = CInt(Tage / 5)
                            If Personen > MaxFC Then
                                Personen = MaxFC
                            End If
                    End Select
                    Dim lngBauphase = GetDataBauphaseLast(pstrPrjNr, False)
                    ' Without a phase to follow there is no start day; the key is not recorded
                    ' and stays open for the next check.
                    If IsNothing(lngBauphase) Then Continue For
                    ' The new phase starts from the end date of the last phase, computed from its
                    ' Beginn and Dauer with the company's Saturday setting; the loop below then
                    ' moves to the following working day.
                    Dim dtmBeginn = DateTimeFunctions.DateBauphaseEnde(lngBauphase.Beginn, lngBauphase.Dauer, AppSettings.EinstellungenFirma.SamstagArbeit)

                    If Not IsNothing(lngBauphase) Then
                        ' Always moves at least one day, then keeps going past holidays, Sundays
                        ' and, unless SamstagArbeit is set, Saturdays. Example: an end on Friday
                        ' with no Saturday work gives the next Monday, or Tuesday if that Monday
                        ' is a holiday.
                        Do
                            dtmBeginn = DateAdd(DateInterval.Day, 1, dtmBeginn)
                            Dim boolSkip As Boolean = False
                            Dim strInfo As String = ""
                            If PlanBZPData.IsFeiertag(dtmBeginn, strInfo) Then
                                boolSkip = True
                            Else

                                If Weekday(dtmBeginn, FirstDayOfWeek.Sunday) = vbSunday Then
                                    boolSkip = True
                                ElseIf Weekday(dtmBeginn, FirstDayOfWeek.Sunday) = vbSaturday Then
                                    If Not AppSettings.EinstellungenFirma.SamstagArbeit Then
                                        boolSkip = True
                                    End If
                                End If
                            End If
                            If Not boolSkip Then
                                Exit Do
                            End If
                        Loop

                        ' Builds FahrzeugeMaschinen copies of "9999" joined by ";"; for 3 this is
                        ' "9999;9999;9999". The value goes into the MitarbeiterNachkalk column.
                        Dim OverTime As String = String.Empty
                        For x = 1 To FahrzeugeMaschinen
                            OverTime &= "9999"
                            If x < FahrzeugeMaschinen Then
                                OverTime &= ";"
                            End If
                        Next
                        ' The same GUID is written as BZPGUID on the phase and on every resource
                        ' row below, which links them.
                        strGuid1 = System.Guid.NewGuid.ToString
                        strSQL = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, Beginn, VorgängerBauphase, "
                        strSQL &= "Verzug, MitarbeiterNachkalk, FahrzeugeMaschinen, Bemerkung, UnterbrechungGUID, SamstagArbeit, Fremdleistung, Reparatur, BZPGUID"
                        strSQL &= ", PA_Index, KO_Index"
                        strSQL &= ") VALUES ("
                        strSQL &= "@PrjNr, "
                        ' The phase number is one above the last phase and the predecessor is the
                        ' last phase, so the new phase is chained directly after it.
                        strSQL &= CStr(lngBauphase.Bauphase + 1) & ", "
                        strSQL &= "'" & "Nachtrag" & "', "
                        strSQL &= Personen.ToString & ", "
                        strSQL &= FahrzeugeMaschinen.ToString & ", "
                        strSQL &= (Personen * FahrzeugeMaschinen).ToString & ", "
                        strSQL &= "'" & dtmBeginn.ToString("dd.MM.yyyy") & "', "
                        strSQL &= CStr(lngBauphase.Bauphase) & ", "
                        strSQL &= 0 & ", '"
                        ' In order: MitarbeiterNachkalk gets OverTime, and FahrzeugeMaschinen,
                        ' Bemerkung and UnterbrechungGUID get empty strings; Fremdleistung and
                        ' Reparatur follow as FALSE.
                        strSQL &= OverTime & "', '" 'MitarbeiterNachkalk; FahrzeugeMaschinen; Bemerkung
                        strSQL &= "', '"
                        strSQL &= "', '"
                        strSQL &= "', "
                        strSQL &= If(AppSettings.EinstellungenFirma.SamstagArbeit, "'" & "TRUE" & "'", "'" & "FALSE" & "'") & ", '"
                        strSQL &= "FALSE" & "', '"
                        strSQL &= "FALSE" & "', '"
                        strSQL &= strGuid1 & "'"
                        strSQL &= ", " & "0" & ", " & "0"
                        strSQL &= ")"

                        cmd2 = New SqlCommand(strSQL, cnn)
                        cmd2.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
                        anz = cmd2.ExecuteNonQuery()
                    End If

                    ' Outer loop is one working day per Personen and inner loop is
                    ' FahrzeugeMaschinen rows on that day. Example: 2 × 3 gives three rows on the
                    ' start day and three on the next working day, six in all, matching Aufwand.
                    Dim dtmIter = dtmBeginn
                    For x = 1 To Personen   ' alle Mitarbeiter
                        For y = 1 To FahrzeugeMaschinen
                            Dim strGuid As String = System.Guid.NewGuid.ToString
                            ' Each row gets its own GUID, FM_Index 0, Nummer '9999', Dauer 3, BL
                            ' and TL FALSE, VM and NM TRUE, and Typ from lngMaxBauphase, which
                            ' stays 0 here.
                            strSQL = "INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, StdPrjIndex) VALUES ('" &
                                            strGuid & "', " &
                                            "@PrjNr, '" &
                                            dtmIter.ToString("dd.MM.yyyy") & "', " &
                                            "0, " &
                                            "'" & "9999" & "', " &
                                            "3, '" &
                                            "FALSE" & "', '" &
                                            "FALSE" & "', '" &
                                            "TRUE" & "', '" &
                                            "TRUE" & "', " &
                                            lngMaxBauphase.ToString & ", '" &
                                            strGuid1 & "', '" &
                                            "FALSE" & "', " &
                                            "0)"

                            cmd2 = New SqlCommand(strSQL, cnn)
                            cmd2.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
                            anz = cmd2.ExecuteNonQuery()
                        Next

                        ' Moves to the next working day only between days, not after the last one,
                        ' using the same skip rules as for the phase start.
                        If x < Personen Then
                            Do
                                dtmIter = DateAdd(DateInterval.Day, 1, dtmIter)
                                Dim boolSkip As Boolean = False
                                Dim strInfo As String = ""
                                If PlanBZPData.IsFeiertag(dtmIter, strInfo) Then
                                    boolSkip = True
                                Else

                                    If Weekday(dtmIter, FirstDayOfWeek.Sunday) = vbSunday Then
                                        boolSkip = True
                                    ElseIf Weekday(dtmIter, FirstDayOfWeek.Sunday) = vbSaturday Then
                                        If Not AppSettings.EinstellungenFirma.SamstagArbeit Then
                                            boolSkip = True
                                        End If
                                    End If
                                End If
                                If Not boolSkip Then
                                    Exit Do
                                End If
                            Loop
                        End If

                    Next
                    ' Appends the key to the stored non-repair list, read through its own
                    ' connection, so CheckNachtrag stops returning it. Example: stored "A;B" plus
                    ' "C" gives "A;B;C"; an empty store gives "C".
                    Dim NachtragSchlüssel = GetDataNachtragSchlüssel(pstrPrjNr, False)
                    If NachtragSchlüssel.Length > 0 Then
                        NachtragSchlüssel &= ";"
                    End If
                    NachtragSchlüssel &= strNachtragSchlüssel
                    ' The UPDATE only changes an existing project row; if there is none, nothing
                    ' is recorded and the key stays open.
                    Dim strUpdate = "UPDATE Plan_BZP_Projekte SET NachtragSchlüssel = @NachtragSchluessel WHERE PrjNr = @PrjNr" & " AND Reparatur = '" & "FALSE" & "'"
                    cmd2 = New SqlCommand(strUpdate, cnn)
                    cmd2.Parameters.AddWithValue("@NachtragSchluessel", If(NachtragSchlüssel, ""))
                    cmd2.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
                    anz = cmd2.ExecuteNonQuery()

                End If
            Next
        Catch ex As Exception
            ' Statements already executed for earlier keys remain in the database; the caller only
            ' gets an empty list.
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of String)
        Finally
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
                cnn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the candidate keys that are not yet in the stored NachtragSchlüssel list for this
    ''' project and repair flag. Example: candidates A, B, C with stored "A;C" give B. Without a
    ''' Plan_BZP_Projekte row, the result is empty rather than all candidates.
    ''' </summary>
    Public Shared Function CheckNachtrag(pbolReparatur As Boolean, pstrPrjNr As String, Optional pstrNachtragSchlüsselVelveLor As List(Of String) = Nothing) As List(Of String)
        Dim strSQL As String = String.Empty
        Dim oCmd As SqlCommand
        Dim iCount As Integer

        Dim oDs As New DataSet()
        Try
            Dim oCn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            oCn.Open()
            Dim oDa As New SqlDataAdapter()
            ' A caller-supplied list is used as it is, duplicates included; only when none is
            ' given are the keys loaded from all type-1 "N" positions of the project.
            If IsNothing(pstrNachtragSchlüsselVelveLor) Then

                pstrNachtragSchlüsselVelveLor = New List(Of String)
                strSQL = "SELECT * FROM Projek_Position2 WHERE PrjNr = @PrjNr AND PosArt = 'N' AND NachtragsTyp = 1"

                oCmd = New SqlCommand(strSQL, oCn)
                oCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
                oDa.SelectCommand = oCmd
                iCount = oDa.Fill(oDs)
                If iCount > 0 Then
                    For Each oRow As DataRow In oDs.Tables(0).Rows
                        If Not IsDBNull(oRow("Schluessel")) Then
                            ' Rows with a NULL Schluessel are skipped; other values are converted
                            ' to String by the implicit conversion of the Add call.
                            pstrNachtragSchlüsselVelveLor.Add(oRow("Schluessel"))
                        End If
                    Next
                End If
            End If

            Dim lstResult As New List(Of String)

            strSQL = "SELECT NachtragSchlüssel FROM Plan_BZP_Projekte WHERE PrjNr = @PrjNr" & " AND Reparatur = " & IIf(pbolReparatur, "'" & "TRUE" & "'", "'" & "FALSE" & "'")
            oDa = New SqlDataAdapter()
            oCmd = New SqlCommand(strSQL, oCn)
            oCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
            oDa.SelectCommand = oCmd
            oDs = New DataSet()
            iCount = oDa.Fill(oDs)
            ' Only the first project row is checked, and only when one exists.
            If oDs.Tables(0).Rows.Count > 0 Then
                Dim strNachtragsSchüssel = String.Empty
                ' A NULL stored list counts as empty, so every candidate is returned.
                If Not IsDBNull(oDs.Tables(0).Rows(0)("NachtragSchlüssel")) Then
                    strNachtragsSchüssel = oDs.Tables(0).Rows(0)("NachtragSchlüssel")
                End If
                For Each Schlüssel In pstrNachtragSchlüsselVelveLor
                    ' Each entry of the semicolon list is compared as a whole key.
                    If Array.IndexOf(strNachtragsSchüssel.Split(CChar(";")), Schlüssel) < 0 Then
                        lstResult.Add(Schlüssel)
                    End If
                Next
            End If

            oCn.Close()
            oCn = Nothing
            Return lstResult

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of String)
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored semicolon list of recorded keys from the first matching project row;
    ''' returns "" when there is no row, the value is NULL or an error occurs.
    ''' </summary>
    Public Shared Function GetDataNachtragSchlüssel(pstrPrjNr As String, pbolReparatur As Boolean) As String
        Dim oDs As DataSet
        Dim iCount As Integer
        Dim oCn As SqlConnection
        Dim strSQL As String

        Try
            oCn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            oCn.Open()

            strSQL = "SELECT NachtragSchlüssel FROM Plan_BZP_Projekte WHERE PrjNr = @PrjNr" & " AND Reparatur = " & IIf(pbolReparatur, "'" & "TRUE" & "'", "'" & "FALSE" & "'")
            Dim cmd = New SqlCommand(strSQL, oCn)
            cmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))

            Dim da = New SqlDataAdapter(cmd)
            oDs = New DataSet
            iCount = da.Fill(oDs)

            ' Closing here is possible because the filled DataSet no longer needs the connection.
            oCn.Close()
            oCn = Nothing

            If oDs.Tables(0).Rows.Count = 0 Then
                Return String.Empty
            Else
                If Not IsDBNull(oDs.Tables(0).Rows(0)("NachtragSchlüssel")) Then
                    Return oDs.Tables(0).Rows(0)("NachtragSchlüssel").ToString
                Else
                    Return String.Empty
                End If
            End If

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Saves the given phases as a template under a name, unless that name already exists.
    ''' pbolCheckExist is only set to True, never reset, so the caller must set it to False first.
    ''' pBauphasen is enumerated late-bound and every item must be a Bauphase.
    ''' </summary>
    Public Shared Sub SetDataProjektBaustein(pstrName As String, pBauphasen As Object, ByRef pbolCheckExist As Boolean)
        Try
            Dim oDs As New DataSet()
            Dim strSQL As String = "SELECT * FROM Plan_BZP_ProjekteVorDefiniert WHERE Name = @Name"
            Dim oCn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim oCmd As New SqlCommand(strSQL, oCn)
            oCmd.Parameters.AddWithValue("@Name", If(pstrName, ""))
            Dim oDa As New SqlDataAdapter()
            oCn.Open()
            oDa.SelectCommand = oCmd
            oDa.Fill(oDs)
            If oDs.Tables(0).Rows.Count > 0 Then
                pbolCheckExist = True
            Else
                Dim i = 0

                For Each Bauphase As CommonPlanBZP.DataObjects.Bauphase In pBauphasen
                    ' Rows are numbered from 1 and each points to the row before it, so the
                    ' template forms a single chain. Example: three phases give lfdNr 1, 2, 3 with
                    ' predecessors 0, 1, 2.
                    i += 1
                    strSQL = "INSERT INTO Plan_BZP_ProjekteVordefiniert" & " (Name, lfdNr, Bezeichnung, Dauer, Vorgängerbauphase) VALUES (" &
                            "@Name, " &
                            i.ToString & ", " &
                            "@Bezeichnung, " &
                            Bauphase.Dauer.ToString & ", " &
                            CStr(i - 1) & ")"
                    Dim oCmd1 As New SqlCommand(strSQL, oCn)
                    oCmd1.Parameters.AddWithValue("@Name", If(pstrName, ""))
                    oCmd1.Parameters.AddWithValue("@Bezeichnung", If(Bauphase.Bezeichnung, ""))
                    oCmd1.ExecuteNonQuery()
                Next
            End If
            oCn.Close()
            oCn = Nothing

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Deletes the project's phases for the given repair flag, reinserts each matching phase from
    ''' AppSettings.ProjektÜbersichtBauphasen, and rebuilds each phase's resources under its URL as
    ''' BZPGUID. The function returns Nothing.
    ''' </summary>
    Public Shared Function SetDataProjekt(pstrProjektNr As String, pbolReparatur As Boolean,
                             Optional pbolSetVorplanungMitarbeiter As Boolean = True)

        Dim lngZyklus As Integer = 0

        Try
            Dim oCn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim strSQL As String = "DELETE FROM Plan_BZP_Bauphasen WHERE (PrjNr = @PrjNr)"
            If pbolReparatur Then
                strSQL &= " AND (Reparatur = '" & "TRUE" & "')"
            Else
                ' For the non-repair case a NULL Reparatur also counts as non-repair, so those
                ' rows are deleted too.
                strSQL &= " AND (Reparatur IS NULL OR Reparatur = '" & "FALSE" & "')"
            End If
            Dim oCmd = New SqlCommand(strSQL, oCn)
            oCmd.Parameters.AddWithValue("@PrjNr", If(pstrProjektNr, ""))

            oCn.Open()
            Dim anz = oCmd.ExecuteNonQuery()

            'Statement zusammenbauen
            strSQL = ""

            For Each Bauphase In AppSettings.ProjektÜbersichtBauphasen
                If Bauphase.PrjNr = pstrProjektNr Then
                    ' And binds tighter than Or, so a phase is taken only when its Reparatur flag
                    ' equals pbolReparatur.
                    If pbolReparatur And Bauphase.Reparatur Or (Not pbolReparatur) And (Not Bauphase.Reparatur) Then

                        Dim dtmBeginn As New Date(2000, 1, 1)
                        Dim dtmStichtag As Date?

                        If Not IsNothing(Bauphase.GerüstStichtag) Then
                            dtmStichtag = Bauphase.GerüstStichtag
                        End If
                        ' Bezeichnung is cut to 100 characters before the insert.
                        If Bauphase.Bezeichnung.Length > 100 Then
                            Bauphase.Bezeichnung = Bauphase.Bezeichnung.Substring(0, 100)
                        End If

                        ' Beginn is always written as 1 Jan 2000 regardless of the phase's own
                        ' start, and FahrzeugeMaschinen is written as an empty string.
                        strSQL = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, " &
                            "Beginn, VorgängerBauphase, Verzug, " &
                            "MitarbeiterNachkalk, FahrzeugeMaschinen, Bemerkung, UnterbrechungGUID, " &
                            "SamstagArbeit, Fremdleistung, Reparatur, " &
                            "BZPGUID, " &
                            "PA_Index, KO_Index, Gerüst) VALUES (@PrjNr," & Bauphase.Bauphase.ToString & ",@Bezeichnung," &
                           Bauphase.Dauer.ToString & "," & Bauphase.MitarbeiterAnzahl.ToString & "," & Bauphase.Aufwand.ToString & ",'" & dtmBeginn.ToString("dd.MM.yyyy") & "'," &
                           Bauphase.VorgängerBauphase.ToString & "," & Bauphase.Verzug.ToString & ",@MitarbeiterNachkalk,'',@Bemerkung,@UnterbrechungGUID" &
                           ", '" & Bauphase.SamstagArbeit.ToString & "', '" & Bauphase.Fremdleistung.ToString & "', '" & Bauphase.Reparatur.ToString & "', " &
                           "@BZPGUID, " & Bauphase.PA_Index.ToString & ", " & Bauphase.KO_Index.ToString & ", '" & Bauphase.Gerüst.ToString & "')"
                        oCmd = New SqlCommand(strSQL, oCn)
                        oCmd.Parameters.AddWithValue("@PrjNr", If(Bauphase.PrjNr, ""))
                        oCmd.Parameters.AddWithValue("@Bezeichnung", If(Bauphase.Bezeichnung, ""))
                        oCmd.Parameters.AddWithValue("@MitarbeiterNachkalk", If(Bauphase.MitarbeiterNachkalk, ""))
                        oCmd.Parameters.AddWithValue("@Bemerkung", If(Bauphase.Bemerkung, ""))
                        oCmd.Parameters.AddWithValue("@UnterbrechungGUID", If(Bauphase.UnterbrechungGUID, ""))
                        oCmd.Parameters.AddWithValue("@BZPGUID", If(Bauphase.URL, ""))
                        anz = oCmd.ExecuteNonQuery()

                        'BZP-Kopfdaten ausgeben
                        Dim ds = GetProjektdatenFromBZPGUID(Bauphase.URL, True)
                        ' ds is read before DeleteResources runs; it is passed to InsertResource
                        ' and, when it has rows, handed to RestoreProjektdatenFromBZPGUID
                        ' afterwards, so the read has to come first.
                        Dim lngCnt = ds.Tables(0).Rows.Count
                        'Ressourcen suchen und neu anlegen
                        'Jeder Mitarbeiter bekommt eine Option
                        DeleteResources(Bauphase.URL, True, False, "", 0)

                        'Options eintragen
                        InsertResource(Bauphase, 0, "9999", lngZyklus, Bauphase.MitarbeiterAnzahl, pbolSetVorplanungMitarbeiter, ds)

                        'Kopfdaten einfüllen
                        If ds.Tables(0).Rows.Count > 0 Then
                            RestoreProjektdatenFromBZPGUID(Bauphase.URL, ds)
                        End If

                        ' Fahrzeuge einfüllen
                        Dim lstFahrzeugeMaschinenFMIndex_Long = GetResourcesFahrzeugeMaschinenFromBZPGUID(Bauphase.URL)

                        'die Maschinendaten werden noch ohne Werte eingetragen
                        'die Werte werden in der BZP angetragen
                        If lstFahrzeugeMaschinenFMIndex_Long.Count > 0 Then

                            ' For each vehicle or machine index, the resources under that index
                            ' are deleted and one entry is inserted with quantity 1.
                            For Each li In lstFahrzeugeMaschinenFMIndex_Long
                                Dim FMIndex As Integer = CInt(li)
                                DeleteResources(Bauphase.URL, False, False, "", FMIndex)
                                Dim Typ As Integer = 0

                                ' The type is chosen from the index ranges for vehicles and for
                                ' machines; an index outside both ranges is inserted with type 0.
                                If FMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) AndAlso FMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug) Then
                                    Typ = ResourceTyp.Fahrzeug
                                ElseIf FMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) AndAlso FMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then
                                    Typ = ResourceTyp.Maschine
                                End If
                                InsertResource(Bauphase, FMIndex, "", Typ, 1, True)
                            Next
                        End If
                    End If
                End If
            Next

            oCn.Close()
            oCn = Nothing

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the entire Plan_KOLONNE_MITARBEITER table with AppSettings.KolonnenMitarbeiter,
    ''' with BAU_LEITER and TECHN_LEITER always FALSE. Nothing is caught here, so errors reach the
    ''' caller. If an insert fails, the delete and any earlier inserts stay in the database.
    ''' </summary>
    Public Shared Sub SetDataKolonneMitarbeiter()
        Dim cnn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        cnn.Open()
        Dim cmdString = "DELETE FROM Plan_KOLONNE_MITARBEITER"
        Dim cmd1 As New SqlCommand(cmdString, cnn)
        Dim i = cmd1.ExecuteNonQuery()
        For Each ko In AppSettings.KolonnenMitarbeiter
            Dim strSQL = "INSERT INTO Plan_KOLONNE_MITARBEITER (KO_INDEX, BAU_LEITER, TECHN_LEITER, NUMMER) VALUES (" &
                    ko.KO_Index.ToString & ", " &
                    "'" & "FALSE" & "', '" &
                    "FALSE" & "', " &
                    "@Nummer)"
            Dim ocmd1 As New SqlCommand(strSQL, cnn)
            ' A Nothing Nummer is stored as an empty string.
            ocmd1.Parameters.AddWithValue("@Nummer", If(ko.Nummer, ""))
            i = ocmd1.ExecuteNonQuery()
        Next

        cnn.Close()
        cnn = Nothing

    End Sub


End Class
End Namespace
