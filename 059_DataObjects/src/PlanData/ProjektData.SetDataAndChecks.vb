' Saves and checks plan data for projects in SQL Server through SqlClient, as shared members of
' the partial ProjektData class. The methods are separate entry points, and each opens its own
' connection from AppSettings.ConnectionString_SQLClient. One saves a batch of wage entries and
' hands back date and project keys for new entries. Others set a project's Pinned flag or its
' start time for a day, copy customer numbers from the two mask tables, and collect pending INSERT
' statements for missing Plan_BZP_Bauphasen rows. The rest remove repeated wage types per employee
' and copy notes between days. Failures go into a ByRef error text in the first method and into
' CdMsgBox.ShowErr everywhere else.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Dialogs
Imports CommonPlanBZP.Classes
Imports DataObjects
Imports TelerikDataConnection

Namespace PlanData
Partial Public Class ProjektData

#Region "Set-Methods"


#End Region


    ''' <summary>
    ''' Saves a batch of wage entries. An entry with RecordNr &gt; 0 that is Changed is updated, an
    ''' entry with RecordNr = 0 is inserted, and any other entry is skipped. After that, all
    ''' RecordNr values in plngRecordNrDeleted are removed with one DELETE. No transaction is used,
    ''' so statements that ran before an exception stay in the database.
    ''' </summary>
    Public Shared Sub SetDataLohnwerteKomfort(pLohnwerte As List(Of DataObjectLohnwertErfassung), plngRecordNrDeleted As List(Of Long),
                                              ByRef pstrCheckProjektListProjektdaten As List(Of String),
                                              ByRef prefstrErrorText As String)

        ' Cleared first so that an empty text on return tells the caller that every statement ran.
        prefstrErrorText = ""

        Try
            Dim strSQL As String = String.Empty
            Dim lngRecordNr As Long = GetNewRecordNrLohnwerte()

            Using cn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
                cn.Open()

                For Each objLohnwert As DataObjectLohnwertErfassung In pLohnwerte

                    'Tätigkeit auf max. 150 Zeichen beschränken
                    If Not IsNothing(objLohnwert.Tätigkeit) AndAlso objLohnwert.Tätigkeit.Length > 150 Then
                        ' The object itself is shortened, so the caller also sees the text cut to
                        ' 150 characters.
                        objLohnwert.Tätigkeit = objLohnwert.Tätigkeit.Substring(0, 150)
                    End If

                    Dim status As Boolean = objLohnwert.Changed

                    Dim strPrjNr As String = objLohnwert.PrjNr
                    ' Only the part before the first CRLF is kept, and it is used both in the SQL
                    ' and in the check key. For example "4711" CRLF "Text" becomes "4711".
                    If strPrjNr.Contains(Chr(13) & Chr(10)) Then
                        strPrjNr = strPrjNr.Substring(0, strPrjNr.IndexOf(Chr(13) & Chr(10)))
                    End If

                    If objLohnwert.RecordNr > 0 AndAlso objLohnwert.Changed Then
                        ' The date goes in as dd.MM.yyyy text, while the project number and the
                        ' activity go in as parameters.
                        strSQL = "UPDATE Nachka_Lohnwerte" &
                            " SET Datum = '" & objLohnwert.Datum.ToString("dd.MM.yyyy") & "'" &
                            ", PrjNr = @PrjNr" &
                            ", MitarbeiterRecNr = " & objLohnwert.MitarbeiterRecNr.ToString &
                            ", Reparatur = " & If(objLohnwert.Reparatur, "'TRUE'", "'FALSE'") &
                            ", Taetigkeit2 = @Taetigkeit"
                        ' The arrival and leaving times are written only for ImpoZeitApp entries.
                        ' Both ZeitKommt and ZeitGeht must then have a value, otherwise .Value
                        ' throws and the message ends up in prefstrErrorText.
                        If objLohnwert.ImpoZeitApp Then
                            strSQL &= ", ZeitKommt = '" & objLohnwert.ZeitKommt.Value.ToString("dd.MM.yyyy HH:mm") & "'" &
                                      ", ZeitGeht = '" & objLohnwert.ZeitGeht.Value.ToString("dd.MM.yyyy HH:mm") & "'"
                        End If

                        ' Wage types with nonzero hours fill slots 1 to i in list order, and
                        ' zero-hour types leave no gap. For example, hours 8, 0 and 1.5 give slot
                        ' 1 = 8.00 and slot 2 = 1.50.
                        Dim i As Integer = 0
                        For Each objLohnart As DataObjectLohnart In objLohnwert.StundenLohnartVerbucht
                            ' The i < 10 check stops at ten slots, so any further wage types are
                            ' not stored.
                            If objLohnart.Stunden <> 0 AndAlso i < 10 Then
                                i = i + 1
                                Dim strStunden As String = objLohnart.Stunden.ToString("0.00")
                                ' Formatting follows the current culture, so a decimal comma is
                                ' turned into a point for the SQL text. For example 7,5 becomes
                                ' "7.50".
                                strStunden = Replace(strStunden, ",", ".")
                                strSQL &= ", LohnartRecNr_" & i.ToString & " = " & objLohnart.RecordNr.ToString &
                                    ", Stunden_" & i.ToString & " = " & strStunden
                            End If
                        Next
                        ' Slots after the last filled one are set to 0, so types from an earlier
                        ' save of this record are cleared. When i is 10, this loop does not run.
                        For p As Integer = (i + 1) To 10
                            strSQL &= ", LohnartRecNr_" & p.ToString & " = 0" &
                                      ", Stunden_" & p.ToString & " = 0"
                        Next

                        strSQL &= " WHERE RecordNr = " & objLohnwert.RecordNr.ToString
                        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
                        cmd.Parameters.AddWithValue("@PrjNr", strPrjNr)
                        cmd.Parameters.AddWithValue("@Taetigkeit", If(objLohnwert.Tätigkeit, String.Empty))
                        cmd.ExecuteNonQuery()
                    ElseIf objLohnwert.RecordNr = 0 Then
                        lngRecordNr += 1

                        ' The column list has ten LohnartRecNr_n/Stunden_n pairs, and the values
                        ' appended below must follow the same order.
                        strSQL = "INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, Reparatur, Taetigkeit2, LohnartRecNr_1, " &
                                "Stunden_1, LohnartRecNr_2, Stunden_2, LohnartRecNr_3, Stunden_3, LohnartRecNr_4, Stunden_4, LohnartRecNr_5, " &
                                "Stunden_5, LohnartRecNr_6, Stunden_6, LohnartRecNr_7, Stunden_7, LohnartRecNr_8, Stunden_8, LohnartRecNr_9, " &
                                "Stunden_9, LohnartRecNr_10, Stunden_10) VALUES ('" & objLohnwert.Datum.ToString("dd.MM.yyyy") &
                                    "', @PrjNr, " & objLohnwert.MitarbeiterRecNr.ToString &
                                    ", " & If(objLohnwert.Reparatur, "'TRUE'", "'FALSE'") &
                                    ", @Taetigkeit"

                        ' Here i counts every nonzero wage type, but only the first ten are
                        ' appended. When i is 10 or more, the padding loop runs zero times, so
                        ' there are always ten value pairs.
                        Dim i As Integer = 0
                        For Each objLohnart As DataObjectLohnart In objLohnwert.StundenLohnartVerbucht
                            If objLohnart.Stunden <> 0 Then
                                i = i + 1
                                If i <= 10 Then
                                    Dim strStunden As String = objLohnart.Stunden.ToString("0.00")
                                    strStunden = Replace(strStunden, ",", ".")
                                    strSQL &= ", " & objLohnart.RecordNr.ToString &
                                        ", " & strStunden
                                End If
                            End If
                        Next
                        ' Pads the missing pairs with zeros. For example, with i = 3, seven ", 0,
                        ' 0" pairs are added.
                        For p As Integer = (i + 1) To 10
                            strSQL &= ", 0, 0"
                        Next
                        strSQL &= ")"

                        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
                        cmd.Parameters.AddWithValue("@PrjNr", strPrjNr)
                        cmd.Parameters.AddWithValue("@Taetigkeit", If(objLohnwert.Tätigkeit, String.Empty))
                        cmd.ExecuteNonQuery()

                        ' The key is the date, a semicolon, R for repair or P for project, and the
                        ' trimmed project number, for example DD.MM.YYYY;P4711. Keys are added
                        ' only for inserted entries, and an identical existing entry prevents a
                        ' second one.
                        Dim key As String = objLohnwert.Datum.ToString("dd.MM.yyyy") & ";" &
                            If(objLohnwert.Reparatur, "R", "P") & strPrjNr
                        ' List.Find returns Nothing for a string that is not present, so each key
                        ' is added at most once.
                        If IsNothing(pstrCheckProjektListProjektdaten.Find(Function(x) x = key)) Then
                            pstrCheckProjektListProjektdaten.Add(objLohnwert.Datum.ToString("dd.MM.yyyy") & ";" &
                                                                 If(objLohnwert.Reparatur, "R", "P") & strPrjNr)
                        End If
                    End If
                Next

                ' The statement is only built when there is something to delete, because otherwise
                ' it would end in a bare WHERE.
                If plngRecordNrDeleted.Count > 0 Then
                    strSQL = "DELETE FROM Nachka_Lohnwerte WHERE "
                    For Each lngRecordNrDeleted As Long In plngRecordNrDeleted
                        strSQL &= "RecordNr = " & lngRecordNrDeleted.ToString & " OR "
                    Next
                    ' Cuts off the trailing " OR " (4 characters). For example, [5, 9] gives
                    ' "RecordNr = 5 OR RecordNr = 9".
                    strSQL = strSQL.Substring(0, strSQL.Length - 4)
                    Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
                    cmd.ExecuteNonQuery()
                End If

            End Using

        Catch ex As Exception
            ' Only the message is returned, and entries saved before the failure stay written.
            prefstrErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Pinned flag on every PLAN_BZP_PROJEKTE row that matches the project number and the
    ''' repair flag. Boolean.ToString writes 'True' or 'False'. Errors are only shown, and the
    ''' caller gets no result.
    ''' </summary>
    Public Shared Sub SetDataPinned(ByVal pstrPrjNr As String,
                                    ByVal pbolReparatur As Boolean,
                                    ByVal pbolPinned As Boolean)

        Try
            Dim strSQL As String = "UPDATE PLAN_BZP_PROJEKTE" &
                " SET Pinned = '" & pbolPinned.ToString & "'" &
                " WHERE PrjNr = @PrjNr" &
                " AND Reparatur = '" & pbolReparatur.ToString & "'"

            Using cn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            cn.Open()
            Dim cmd As New SqlCommand(strSQL, cn)
            ' A Nothing project number is sent as an empty string, so the parameter always has a
            ' value.
            cmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            cmd.ExecuteNonQuery()
            cn.Close()
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the start time of a project for one day. If a row already exists for that day, number
    ''' and repair flag, all such rows of that day get the new time. Otherwise one row is inserted.
    ''' </summary>
    Public Shared Sub SetDataPrjStart(ByVal pdatDatum As Date,
                                      ByVal pstrPrjNr As String,
                                      ByVal pbolReparatur As Boolean,
                                      ByVal ptsPrjStart As TimeSpan)

        Try

            Dim ds As New System.Data.DataSet

            Using cn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

            ' The day is matched as the half-open range from pdatDatum up to the next day, so a
            ' stored time of any hour of that day is found.
            Dim strSQL As String = "SELECT * FROM Plan_ProjektStart WHERE (" &
                "DatumZeit >= '" & pdatDatum.ToString("dd.MM.yyyy") & "'" &
                " AND DatumZeit < '" & DateAdd(DateInterval.Day, 1, pdatDatum).ToString("dd.MM.yyyy") & "')" &
                " AND (PrjNr = @PrjNr" &
                " AND Reparatur = '" & pbolReparatur.ToString & "')"

            Dim cmd As New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            Dim da As New SqlDataAdapter

            cn.Open()
            da.SelectCommand = cmd
            da.Fill(ds)

            ' Only hours and minutes of the TimeSpan are used, with seconds fixed to 00 and whole
            ' days dropped. For example, 7:30 gives "<date> 07:30:00".
            Dim strDatumZeit As String = pdatDatum.ToString("dd.MM.yyyy") & " " &
                ptsPrjStart.Hours.ToString("00") & ":" & ptsPrjStart.Minutes.ToString("00") & ":00"

            If ds.Tables(0).Rows.Count > 0 Then
                strSQL = "UPDATE Plan_ProjektStart" &
                    " SET DatumZeit = '" & strDatumZeit & "'" &
                    " WHERE DatumZeit >= '" & pdatDatum.ToString("dd.MM.yyyy") & "'" &
                    " AND DatumZeit < '" & DateAdd(DateInterval.Day, 1, pdatDatum).ToString("dd.MM.yyyy") & "'" &
                    " AND PrjNr = @PrjNr" &
                    " AND Reparatur = '" & pbolReparatur.ToString & "'"
            Else
                strSQL = "INSERT INTO Plan_ProjektStart" &
                    " (DatumZeit, PrjNr, Reparatur)" &
                    " VALUES ('" & strDatumZeit & "', @PrjNr, '" & pbolReparatur.ToString & "')"
            End If

            ' A new command is built for the second statement on the connection that is still
            ' open, with its own @PrjNr parameter.
            cmd = New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            cmd.ExecuteNonQuery()
            cn.Close()
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    'Aktualisieren der KundenNr in den aktivierten Standardprojekten aus Velvelor
    Public Shared Sub CheckKundeNrFromVelveLor()
        ' Loads the activated projects and both mask tables into memory once. For each project it
        ' takes HNR from Projek_Vormaske by PrjNr, or from Repara_Vormaske by RepNr for repairs.
        ' It writes that value to KundenNr only when the value differs.
        Try
            Using cn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            cn.Open()

            Dim dsPrj As New DataSet
            Dim cmd As New SqlCommand("SELECT PrjNr, KundenNr, Reparatur FROM Plan_BZP_Projekte WHERE Aktiviert = 'TRUE'", cn)
            Dim da As New SqlDataAdapter
            da.SelectCommand = cmd
            Dim li As Long = da.Fill(dsPrj)

            Dim dsPrjNeu As New DataSet
            cmd = New SqlCommand("SELECT PrjNr, HNR FROM Projek_Vormaske", cn)
            da = New SqlDataAdapter
            da.SelectCommand = cmd
            li = da.Fill(dsPrjNeu)

            Dim dsRep As New DataSet
            cmd = New SqlCommand("SELECT RepNr, HNR FROM Repara_Vormaske", cn)
            da = New SqlDataAdapter
            da.SelectCommand = cmd
            li = da.Fill(dsRep)

            For Each row As DataRow In dsPrj.Tables(0).Rows
                Dim strPrjNr As String = CType(row.Item("PrjNr"), String)
                ' A null KundenNr counts as empty, so any non-empty HNR in the mask table leads to
                ' an update.
                Dim strKundeNr As String = CType(IIf(IsDBNull(row.Item("KundenNr")), String.Empty, row.Item("KundenNr")), String)
                Dim bolReparatur As Boolean = False
                ' A null Reparatur is treated as a project, so the project mask table is searched.
                If Not IsDBNull(row.Item("Reparatur")) Then bolReparatur = CType(IIf(CType(row.Item("Reparatur"), Boolean), True, False), Boolean)
                Dim rowsProjekt As DataRow()

                If Not bolReparatur Then
                    ' Single quotes are doubled to fit the DataTable.Select filter syntax. For
                    ' example O'1 becomes 'O''1'.
                    rowsProjekt = dsPrjNeu.Tables(0).Select("PrjNr = '" & strPrjNr.Replace("'", "''") & "'")
                Else
                    rowsProjekt = dsRep.Tables(0).Select("RepNr = '" & strPrjNr.Replace("'", "''") & "'")
                End If

                ' Only the first match is used. DataRow lookup by name ignores case, so "HNr"
                ' finds the HNR column. A null HNR leaves KundenNr as it is.
                If rowsProjekt.Length > 0 AndAlso Not IsDBNull(rowsProjekt(0).Item("HNr")) Then
                    Dim strNeueKundeNr As String = CType(rowsProjekt(0).Item("HNr"), String)
                    ' Writes only changed numbers, each with its own UPDATE on the same open
                    ' connection.
                    If strKundeNr <> strNeueKundeNr Then
                        Dim strSQL As String = "UPDATE Plan_BZP_Projekte SET KundenNr = @KundenNr WHERE PrjNr = @PrjNr AND Reparatur = '" & bolReparatur.ToString & "'"
                        Dim cmdUpdate As New SqlCommand(strSQL, cn)
                        cmdUpdate.Parameters.AddWithValue("@KundenNr", strNeueKundeNr)
                        cmdUpdate.Parameters.AddWithValue("@PrjNr", strPrjNr)
                        Dim li2 As Long = cmdUpdate.ExecuteNonQuery
                    End If
                End If

            Next

            cn.Close()
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Writes nothing itself. For each BZPGUID in the project data of the date range that has no
    ''' Plan_BZP_Bauphasen row, it builds one INSERT statement. Each statement becomes a checked
    ''' CheckBox added to pchkPrüfProtokollList, so the caller can run the chosen ones. Returns
    ''' True, or False after showing an error.
    ''' </summary>
    Public Shared Function CheckProjektdatenBZP(ByVal pdatVon As Date,
                                                ByVal pdatBis As Date,
                                                ByRef pchkPrüfProtokollList As List(Of CheckBox)) As Boolean

        Dim cn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        Try

            Dim strSQL As String = String.Empty
            Dim dsProjektZeit As DataSet = PlanBZPData.GetDataProjektDatenZeitraum(strSQL, String.Empty, False, pdatVon, pdatBis, True, True)

            Dim dsBauphasen As DataSet = GetBZPGUIDBauphasen()

            Dim ListAddedBauphasen As New List(Of String)
            For Each row As DataRow In dsProjektZeit.Tables(0).Rows
                Dim strBZPGUID As String = String.Empty
                If Not IsDBNull(row.Item("BZPGUID")) Then strBZPGUID = row.Item("BZPGUID").ToString

                If strBZPGUID <> String.Empty Then
                    ' Checks the GUID against the phase rows loaded once above, not against the
                    ' database per row.
                    Dim rowsBauphase As DataRow() = dsBauphasen.Tables(0).Select("BZPGUID = '" & strBZPGUID & "'")
                    If rowsBauphase.Length = 0 Then
                        ' ListAddedBauphasen makes sure there is one statement per GUID even when
                        ' the GUID appears on several rows. The CheckBox then shows the project
                        ' and date of the first row.
                        If IsNothing(ListAddedBauphasen.Find(Function(x) x = strBZPGUID)) Then
                            ' The name is "Reorg [" plus today as yyMMdd, a dash and the current
                            ' time as HH:mm plus "]".
                            Dim strStandardBezeichnung As String = "Reorg [" & Date.Today.ToString("yyMMdd") & "-" & Now.ToString("HH:mm") & "]"
                            Dim strPrjNr As String = row.Item("PrjNr").ToString
                            Dim datDatum As Date = CDate(row.Item("Datum"))
                            Dim bolReparatur As Boolean = False
                            If Not IsDBNull(row.Item("Reparatur")) Then bolReparatur = CType(row.Item("Reparatur"), Boolean)

                            Dim strSqlINS As String = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, Beginn, Reparatur, BZPGUID"
                            strSqlINS &= ", PA_Index, KO_Index"
                            strSqlINS &= ") VALUES ("

                            ' The new phase gets Bauphase 1, Dauer 1, no staff, no effort and a
                            ' fixed Beginn. The project number and the GUID are put in as literal
                            ' text.
                            strSqlINS &= "'" & strPrjNr & "', 1, '" & strStandardBezeichnung & "', 1, 0, 0, '" & New Date(2000, 1, 1).ToString("dd.MM.yyyy") & "', "
                            strSqlINS &= If(bolReparatur, "'TRUE'", "'FALSE'") & ", '" & strBZPGUID & "'"
                            strSqlINS &= ", 0, 0"
                            strSqlINS &= ")"

                            ListAddedBauphasen.Add(strBZPGUID)

                            ' The Tag holds the full statement to run, and the Content is only the
                            ' text shown to the user.
                            pchkPrüfProtokollList.Add(New CheckBox With {.IsChecked = True, .Content = "Projekt: " & strPrjNr & " - Datum: " & datDatum.ToString("dd.MM.yyyy"), .Tag = strSqlINS})
                        End If
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If cn.State = ConnectionState.Open Then
                cn.Close()
                cn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' For each employee number that appears on more than one Mitarbeiter position, keeps the first
    ''' position for each LA_Nummer of the linked standard project. Later positions with the same
    ''' LA_Nummer are removed from ItemsSource. Positions whose StdPrjIndex has no entry in
    ''' AppSettings.ProjektListStandard are kept. Returns True, or False after showing an error.
    ''' </summary>
    Public Shared Function CheckStdPrjLohnartMehrfachMitarbeiter(ByVal pStdProjekt As DataObjectProjekt) As Boolean
        Try
            If pStdProjekt.ItemsSource.Count = 0 Then Return True

            ' Collects each employee number once, in the order it first appears.
            Dim listMitarbeiter As New List(Of String)

            For Each objDataObjectProjektPosition As DataObjectProjektPosition In pStdProjekt.ItemsSource

                If objDataObjectProjektPosition.Typ = Settings.PositionTyp.Mitarbeiter Then
                    If listMitarbeiter.IndexOf(objDataObjectProjektPosition.Nummer) < 0 Then
                        listMitarbeiter.Add(objDataObjectProjektPosition.Nummer)
                    End If
                End If
            Next

            For Each strMitarbeiter As String In listMitarbeiter

                ' For example, if employee 12 has three positions whose standards carry LA 100,
                ' 200 and 100, the third one is removed.
                Dim listPositionen As List(Of DataObjectProjektPosition) _
                    = pStdProjekt.ItemsSource.FindAll(Function(x) x.Typ = Settings.PositionTyp.Mitarbeiter AndAlso x.Nummer = strMitarbeiter)

                Dim listPositionenRemove As New List(Of DataObjectProjektPosition)

                Dim listLohnartenCheck As New List(Of String)

                If listPositionen.Count > 1 Then
                    For Each objDataObjectProjektPosition As DataObjectProjektPosition In listPositionen
                        Dim objDataObjectProjektStandard As DataObjectProjektStandard _
                            = AppSettings.ProjektListStandard.Find(Function(x) x.StdPrjIndex = objDataObjectProjektPosition.StdPrjIndex)

                        If Not IsNothing(objDataObjectProjektStandard) Then
                            If listLohnartenCheck.IndexOf(objDataObjectProjektStandard.LA_Nummer) < 0 Then
                                listLohnartenCheck.Add(objDataObjectProjektStandard.LA_Nummer)
                            Else
                                listPositionenRemove.Add(objDataObjectProjektPosition)
                            End If
                        End If
                    Next

                    ' FindAll returned a separate list, so removing from ItemsSource here does not
                    ' affect the loops over listPositionen.
                    If listPositionenRemove.Count > 0 Then
                        For Each objDataObjectProjektPosition As DataObjectProjektPosition In listPositionenRemove
                            pStdProjekt.ItemsSource.Remove(objDataObjectProjektPosition)
                        Next
                    End If

                End If

            Next
            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Copies the notes of one day to another with GetDataNotizen and SetDataNotizen, and asks
    ''' before replacing notes that already exist.
    ''' </summary>
    Public Shared Sub CopyNotizen(ByVal pdatCopyFrom As Date, ByVal pdatCopyTo As Date)

        Try
            Dim strNotizenCopyFrom As String = GetDataNotizen(pdatCopyFrom)
            Dim strNotizenCopyTo As String = GetDataNotizen(pdatCopyTo)

            ' If the source is empty and the target has notes, nothing is done, so existing notes
            ' are not wiped. If both are empty, the code goes on and writes the empty text.
            If strNotizenCopyFrom = String.Empty AndAlso strNotizenCopyTo <> String.Empty Then
                Exit Sub
            ElseIf strNotizenCopyTo <> String.Empty Then
                Dim ret As MessageBoxResult
                ret = MessageBox.Show("In der Tagesplanung vom " + pdatCopyTo.ToString("dd.MM.yyyy") + " wurden bereits Notizen erfasst." & vbCrLf & "Sollen diese überschrieben werden?",
                                          "prüfe Notizen...",
                                          MessageBoxButton.YesNo,
                                          MessageBoxImage.Question)

                If ret <> MessageBoxResult.Yes Then Exit Sub
            End If

            ' Runs when the target had no notes, or after the user confirmed.
            PlanData.ProjektData.SetDataNotizen(pdatCopyTo, strNotizenCopyFrom)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
End Namespace
