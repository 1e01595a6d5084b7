' Loads predefined project building blocks and a construction-phase overview filtered by
' construction manager from SQL Server, and decides whether a phase's date change may be applied.
' GetDataProjektBausteine either lists the distinct template names or returns the ordered blocks
' of one template. GetDataProjektÜbersichtBauleiter joins phases with their projects for a period,
' keeps only phases whose manager is checked, and builds tooltips from detail data fetched once
' per call. As a side effect it widens the first and last phase dates in
' AppSettings.ProjektAuswahl. BauphaseChanged finds chained successors in
' AppSettings.ProjektÜbersichtBauphasen, so that list must be filled before it is called.
Imports System.Web
Imports System.Windows
Imports Codex.OpenWeatherMap
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes.PlanBZPData
Imports Common.VB.Dialogs
Imports Common.VB.Classes.DataAccess
Imports BZPData.Classes.DataAccess
Imports DataObjects
Imports System.Windows.Media.Animation

Namespace BZPData
Partial Public Class ProjektData

   ''' <summary>
   ''' With pbolAllRecords True, returns every block of the named template ordered by lfdNr, each
   ''' with AnzahlMitarbeiter 1 and Checked True; with False, returns one object per distinct
   ''' template name with only Name set. On any exception the message goes to pstrErrorText and an
   ''' empty list is returned; pstrErrorText is left untouched on success.
   ''' </summary>
   Public Shared Function GetDataProjektBausteine(ByRef pstrErrorText As String, ByVal pbolAllRecords As Boolean, pstrProjektName As String) As List(Of DataObjects.ProjektBaustein)

      Dim list As New List(Of DataObjects.ProjektBaustein)
      Dim dataSet As New DataSet
      Dim strSql As String = ""


      If pbolAllRecords Then
         strSql = ("SELECT * FROM Plan_BZP_ProjekteVorDefiniert WHERE Name = @Name ORDER BY lfdNr")
      Else
         strSql = ("SELECT DISTINCT Name FROM Plan_BZP_ProjekteVorDefiniert ORDER BY Name")
      End If

      Dim connection As SqlClient.SqlConnection = Nothing
      Try

         connection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
         Dim command As New SqlClient.SqlCommand(strSql, connection)
         ' If() turns a Nothing name into an empty string so the parameter always carries a value;
         ' the DISTINCT query ignores the parameter.
         command.Parameters.AddWithValue("@Name", If(pstrProjektName, ""))
         Dim adapter As New SqlClient.SqlDataAdapter
         connection.Open()
         adapter.SelectCommand = command
         adapter.Fill(dataSet)

         For Each datRow As DataRow In dataSet.Tables(0).Rows
            If pbolAllRecords Then
               ' CStr and CInt throw on DBNull in these columns, so a single incomplete row sends
               ' control to the Catch and the caller gets an empty list instead of a partial one.
               list.Add(New DataObjects.ProjektBaustein With {.Name = CStr(datRow("Name")), .lfdNr = CInt(datRow("lfdNr")), .Bezeichnung = CStr(datRow("Bezeichnung")), .Dauer = CInt(datRow("Dauer")), .AnzahlMitarbeiter = 1, .Checked = True})
            Else
               list.Add(New DataObjects.ProjektBaustein With {.Name = CStr(datRow("Name"))})
            End If

         Next
         connection.Close()
         connection = Nothing
         Return list

      Catch ex As Exception
         pstrErrorText = ex.Message
         If connection IsNot Nothing Then connection.Close()
         Return New List(Of DataObjects.ProjektBaustein)
      End Try


   End Function
   ''' <summary>
   ''' Returns phases whose Beginn lies within the period, for projects whose manager is checked in
   ''' pBauleiter. The ORDER BY on manager number, Beginn and PrjNr fixes the order in which color
   ''' indexes are handed out.
   ''' </summary>
   Public Shared Function GetDataProjektÜbersichtBauleiter(ByRef pstrErrorText As String, pdatZeitraumVon As DateTime, pdatZeitraumBis As DateTime, pBauleiter As List(Of DataObjects.Bauleiter)) As List(Of Bauphase)
      Dim intMitarbeiterAnzahl As Integer = 0
      Dim listOfBauphasen As New List(Of Bauphase)

      Dim intCI As Integer = 0

      Dim connection As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
      connection.Open()
      Dim dataSet As New DataSet

      Dim strSql As String = "SELECT Plan_BZP_Bauphasen.*, Plan_BZP_Projekte.PrjBezeichnung, Plan_BZP_Projekte.Kunde, Plan_BZP_Projekte.BauleiterPersNr, Plan_BZP_Projekte.Aktiviert FROM Plan_BZP_Bauphasen INNER JOIN Plan_BZP_Projekte ON " &
                       "Plan_BZP_Bauphasen.PrjNr = Plan_BZP_Projekte.PrjNr"

      strSql &= " WHERE (Beginn >= '" & pdatZeitraumVon.ToString("dd.MM.yyyy") & "' AND Beginn <= '" & pdatZeitraumBis.ToString("dd.MM.yyyy") & "') "
      strSql &= "AND (Plan_BZP_Bauphasen.Reparatur = Plan_BZP_Projekte.Reparatur)"
      strSql &= " ORDER BY Plan_BZP_Projekte.BauleiterPersNr, Plan_BZP_Bauphasen.Beginn, Plan_BZP_Bauphasen.PrjNr"

      ' Detail rows for the whole period are loaded once here and filtered per phase by BZPGUID
      ' inside the loop, instead of one query per phase; this call shares pstrErrorText.
      Dim datSetProjektDetailData As DataSet = GetDataProjektDatenZeitraum(pstrErrorText, "", False, pdatZeitraumVon, pdatZeitraumBis)

      Try
         Dim Command As New SqlClient.SqlCommand(strSql, connection)
         Dim adapter As New SqlClient.SqlDataAdapter
         adapter.SelectCommand = Command
         adapter.Fill(dataSet)

         Dim intRowsCount As Integer = dataSet.Tables(0).Rows.Count

         For Each datRow As DataRow In dataSet.Tables(0).Rows

            Dim strBauleiterPersnr As String = ""
            If Not IsDBNull(datRow("BauleiterPersNr")) Then
               strBauleiterPersnr = CStr(datRow("BauleiterPersNr"))
            End If

            ' Phases with a null or empty BauleiterPersNr are skipped entirely.
            If Not String.IsNullOrEmpty(strBauleiterPersnr) Then

               Dim bolChecked As Boolean = False
               ' The first entry with a matching number decides; a manager missing from pBauleiter
               ' counts as unchecked, so that manager's phases are dropped.
               For Each BL As DataObjects.Bauleiter In pBauleiter
                  If BL.BauleiterPersNr = strBauleiterPersnr Then
                     bolChecked = BL.IsChecked
                     Exit For
                  End If
               Next


               If bolChecked Then
                  ' The index counts kept phases and wraps back to 1 after MaxColorIndex; if
                  ' MaxColorIndex were 3, five kept phases would get 1, 2, 3, 1, 2.
                  intCI += 1
                  If intCI > MaxColorIndex Then
                     intCI = 1
                  End If

                  ' Sorting by Typ then Datum groups the tooltip lines by resource type in date
                  ' order.
                  Dim datRows As DataRow() = datSetProjektDetailData.Tables(0).Select("BZPGUID = '" + datRow("BZPGUID") + "'", "Typ, Datum")

                  Dim strToolTip As String = ""
                  Dim ListOfPersNr As New List(Of String)
                  Dim ListOfFMIndex As New List(Of Integer)

                  If datRows.Length > 0 Then

                     For Each datRowDetailData As DataRow In datRows
                        Select Case datRowDetailData("Typ")

                           Case ResourceTyp.Mitarbeiter
                              Dim strPersNr As String = datRowDetailData("Nummer")
                              ' Employee rows with Nummer "9999" add nothing; every other employee
                              ' number is listed once, however many detail rows it has.
                              If datRowDetailData("Nummer") = "9999" Then

                              Else
                                 If ListOfPersNr.IndexOf(strPersNr) < 0 Then
                                    ListOfPersNr.Add(strPersNr)
                                    strToolTip &= GetMitarbeiterNameFromPersNr(strPersNr) & vbCrLf
                                 End If
                              End If

                           Case ResourceTyp.Fahrzeug
                              ' Vehicles and machines share ListOfFMIndex, so an FM_Index already
                              ' listed under one type is not added again under the other.
                              Dim intFMIndex As Integer = datRowDetailData("FM_Index")
                              If ListOfFMIndex.IndexOf(intFMIndex) < 0 Then
                                 ListOfFMIndex.Add(intFMIndex)
                                 strToolTip &= GetFahrzeugBezeichnungFromFMIndex(intFMIndex) & vbCrLf
                              End If

                           Case ResourceTyp.Maschine
                              Dim intFMIndex As Integer = datRowDetailData("FM_Index")
                              If ListOfFMIndex.IndexOf(intFMIndex) < 0 Then
                                 ListOfFMIndex.Add(intFMIndex)
                                 strToolTip &= GetMaschineBezeichnungFromFMIndex(intFMIndex) & vbCrLf
                              End If
                        End Select
                     Next
                  End If
                  ' Trimming the CR and LF characters removes the line break that follows the last
                  ' tooltip entry.
                  strToolTip = strToolTip.Trim(vbCrLf.ToCharArray)

                  Dim strBemerkung As String = ""

                  If Not IsDBNull(datRow("BauleiterPersNr")) Then
                     ' Bemerkung shows the manager name, falling back to a fixed text when the
                     ' lookup returns nothing.
                     strBemerkung = AppSettings.GetBauleiterFromPersNr(CStr(datRow("BauleiterPersNr")))
                  End If
                  If String.IsNullOrEmpty(strBemerkung) Then
                     strBemerkung = "ohne BL-Zuordnung"
                  End If
                  ' The Kunde column is stored in the URL property; null Kunde, Reparatur and
                  ' Bezeichnung values become "", False and "".
                  Dim strURL As String = CType(IIf(IsDBNull(datRow("Kunde")), "", datRow("Kunde")), String)
                  Dim bolReperatur As Boolean = CBool(IIf(IsDBNull(datRow("Reparatur")), False, datRow("Reparatur")))
                  Dim strPrjBez As String = CStr(IIf(IsDBNull(datRow("Bezeichnung")), "", datRow("Bezeichnung")))

                  ' Ende comes from DateBauphaseEnde using Beginn, Dauer and SamstagArbeit, with a
                  ' null SamstagArbeit treated as False. A DBNull in any field converted without
                  ' an IsDBNull check throws, and the Catch then discards the whole result.
                  listOfBauphasen.Add(New Bauphase With {.PrjNr = CStr(datRow("PrjNr")),
                                                                  .Bauphase = CInt(datRow("Bauphase")),
                                                                  .Bezeichnung = strPrjBez,
                                                                  .Dauer = CInt(datRow("Dauer")),
                                                                  .MitarbeiterAnzahl = intMitarbeiterAnzahl,
                                                                  .Aufwand = CInt(datRow("Aufwand")),
                                                                  .Beginn = CDate(datRow("Beginn")),
                                                                  .Ende = DateBauphaseEnde(CDate(datRow("Beginn")), CInt(datRow("Dauer")), CBool(IIf(IsDBNull(datRow("SamstagArbeit")), False, datRow("SamstagArbeit")))),
                                                                  .VorgängerBauphase = CInt(datRow("VorgängerBauphase")),
                                                                  .Verzug = CInt(datRow("Verzug")),
                                                                  .ToolTip = strToolTip,
                                                                  .Bemerkung = strBemerkung,
                                                                  .UnterbrechungGUID = CStr(IIf(IsDBNull(datRow("UnterbrechungGUID")), "", datRow("UnterbrechungGUID"))),
                                                                  .ColorIndex = intCI,
                                                                  .URL = strURL,
                                                                  .Fremdleistung = CBool(IIf(IsDBNull(datRow("Fremdleistung")), False, datRow("Fremdleistung"))),
                                                                  .Reparatur = bolReperatur,
                                                                  .PrjAktiviert = CBool(datRow("Aktiviert"))})

                  ' Only the first ProjektAuswahl entry with the same PrjNr is updated. 2000-01-01
                  ' is treated as unset, and the dates are only ever widened. Example: with
                  ' BauphaseFirst unset, phases starting on the 10th and then on the 5th set it to
                  ' the 10th and then lower it to the 5th. Because the shared entries are modified
                  ' in place, the values carry over into later calls.
                  For Each pA As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                     If pA.PrjNr = CStr(datRow("PrjNr")) Then
                        If pA.BauphaseFirst = New Date(2000, 1, 1) Then
                           pA.BauphaseFirst = datRow("Beginn")
                        ElseIf datRow("Beginn") < pA.BauphaseFirst Then
                           pA.BauphaseFirst = datRow("Beginn")
                        End If
                        If pA.BauphaseLast = New Date(2000, 1, 1) Then
                           pA.BauphaseLast = DateBauphaseEnde(CDate(datRow("Beginn")), CInt(datRow("Dauer")), CBool(IIf(IsDBNull(datRow("SamstagArbeit")), False, datRow("SamstagArbeit"))))
                        Else
                           ' The end is recomputed the same way as Ende above, so BauphaseLast
                           ' matches the largest Ende among this project's kept phases.
                           Dim datBauphaseEnde As Date = DateBauphaseEnde(CDate(datRow("Beginn")), CInt(datRow("Dauer")), CBool(IIf(IsDBNull(datRow("SamstagArbeit")), False, datRow("SamstagArbeit"))))
                           If datBauphaseEnde > pA.BauphaseLast Then
                              pA.BauphaseLast = datBauphaseEnde
                           End If
                        End If
                        Exit For
                     End If
                  Next


               End If

            End If

         Next

      Catch ex As Exception
         ' The list built so far is discarded, but ProjektAuswahl updates already made stay in
         ' place.
         pstrErrorText = ex.Message
         connection.Close()
         Return New List(Of Bauphase)
      End Try
      connection.Close()
      connection = Nothing

      Return listOfBauphasen

   End Function

   ''' <summary>
   ''' Returns True when the change is allowed. It shows an error box and returns False when wage
   ''' values in the post-calculation block either the changed days or the span of a chained
   ''' successor. Any exception is also shown and answered with False.
   ''' </summary>
   Public Shared Function BauphaseChanged(pBauphaseBeforeChanged As Bauphase, ByVal pdatNewBegin As Date, ByVal pdatNewEnd As Date) As Boolean

      Dim datZeitraumVon As Date
      Dim datZeitraumBis As Date
      Dim bolCheckRequired As Boolean = False
      Dim intCheckResult As Integer = 0
      Dim datChangedBauphaseCheckDate As Date = DateTime.Today
      Dim intPersNr As Integer = 0
      Dim strMsg As String = String.Empty


      Try
         ' The branches are exclusive and tried in this order, so only one interval is checked.
         ' Example: old phase 03.06–10.06 with new end 07.06 checks 08.06–10.06, the days dropped
         ' at the end, even if the begin moved as well.
         If pdatNewEnd < pBauphaseBeforeChanged.Ende Then
            ' check Zeitraum vor neuem Ende
            datZeitraumVon = DateAdd(DateInterval.Day, 1, pdatNewEnd)
            datZeitraumBis = pBauphaseBeforeChanged.Ende
            bolCheckRequired = True
         ElseIf pdatNewBegin > pBauphaseBeforeChanged.Beginn Then
            ' check Zeitraum von geändertem Beginn
            datZeitraumVon = pBauphaseBeforeChanged.Beginn
            ' Example: old Beginn 03.06 and new Beginn 05.06 check 03.06–04.06, the days dropped
            ' at the start.
            datZeitraumBis = DateAdd(DateInterval.Day, -1, pdatNewBegin)
            bolCheckRequired = True
         ElseIf pdatNewBegin = pBauphaseBeforeChanged.Beginn And pdatNewEnd > pBauphaseBeforeChanged.Ende Then
            ' check Zeitraum nach Verlängerung
            datZeitraumVon = DateAdd(DateInterval.Day, 1, pBauphaseBeforeChanged.Ende)
            ' Example: Beginn kept and end moved from 10.06 to 12.06 checks 11.06–12.06. Moving
            ' the begin earlier or keeping both dates leads to no check here.
            datZeitraumBis = pdatNewEnd
            bolCheckRequired = True
         End If

         If bolCheckRequired Then
            ' Prüfe Nachkalk-Lohnwerte
            intCheckResult = CheckNachkalkulationMitarbeiterAusPlaner(pBauphaseBeforeChanged.PrjNr, pBauphaseBeforeChanged.Reparatur, datZeitraumVon,
               datZeitraumBis, datChangedBauphaseCheckDate, intPersNr)
            ' Any positive result blocks the change. The message names a single date when the
            ' checked interval is one day long.
            If intCheckResult > 0 Then
               If datZeitraumVon = datZeitraumBis Then
                  strMsg = "Die Veränderung der Bauphase ist nicht zulässig da am: " & datZeitraumVon.ToString("dd.MM.yy") & " bereits Lohnwerte in der Nachkalkulation für diese Mitarbeiter vorliegen."
               Else
                  strMsg = "Die Veränderung der Bauphase ist nicht zulässig da im Zeitraum: " & datZeitraumVon.ToString("dd.MM.yy") & "-" & datZeitraumBis.ToString("dd.MM.yy") & " bereits Lohnwerte für diese Mitarbeiter in der Nachkalkulation vorliegen."
               End If
               MessageBox.Show(strMsg, "Prüfe Lohnwerte...", MessageBoxButton.OK, MessageBoxImage.Error)
               Return False
            End If
         End If

         ' Prüfe, ob nach der veränderten Bauphase eine weitere Bauphase untereinander verkettet ist...
         Dim listOfFollowingBauphasen As New List(Of Bauphase)
         ' Successors are collected only when the changed phase itself has a predecessor. The walk
         ' stops at a missing successor, at the changed phase itself, or at a phase whose GUID
         ' equals one already added.
         If pBauphaseBeforeChanged.VorgängerBauphase >= 1 Then

            ' Successors come only from the in-memory overview list; Find returns the first phase
            ' in the same project whose predecessor number equals this phase's number.
            Dim FollowingBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(p) p.VorgängerBauphase = pBauphaseBeforeChanged.Bauphase And
                                    p.PrjNr = pBauphaseBeforeChanged.PrjNr)

            If Not IsNothing(FollowingBauphase) AndAlso Not String.Equals(FollowingBauphase.BZPGUID, pBauphaseBeforeChanged.BZPGUID) Then
               listOfFollowingBauphasen.Add(FollowingBauphase)
               Dim previousBauphase As Bauphase = FollowingBauphase

               Do
                  FollowingBauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(p) p.VorgängerBauphase = FollowingBauphase.Bauphase And
                                    p.PrjNr = FollowingBauphase.PrjNr)

                  If Not IsNothing(FollowingBauphase) AndAlso
                     Not String.Equals(FollowingBauphase.BZPGUID, pBauphaseBeforeChanged.BZPGUID) AndAlso
                     Not String.Equals(FollowingBauphase.BZPGUID, previousBauphase.BZPGUID) AndAlso
                     Not listOfFollowingBauphasen.Exists(Function(b) String.Equals(b.BZPGUID, FollowingBauphase.BZPGUID)) Then
                     listOfFollowingBauphasen.Add(FollowingBauphase)
                  Else
                     Exit Do
                  End If
               Loop
            End If
         End If
         If listOfFollowingBauphasen.Count > 0 Then

            For Each Bauphase As Bauphase In listOfFollowingBauphasen

               ' Successors are checked only when the end date changes; a change of only the begin
               ' leaves them unchecked.
               If pBauphaseBeforeChanged.Ende = pdatNewEnd Then
                  ' Bauphase wurde nicht verschoben
               Else
                  ' Prüfe Nachkalk-Lohnwerte
                  datChangedBauphaseCheckDate = New Date(2000, 1, 1)
                  intCheckResult = CheckNachkalkulationMitarbeiterAusPlaner(Bauphase.PrjNr, Bauphase.Reparatur, Bauphase.Beginn,
                                         Bauphase.Ende, datChangedBauphaseCheckDate, intPersNr)
                  If intCheckResult > 0 Then
                     strMsg = "Die Veränderung der Bauphase ist nicht zulässig da "
                     If Bauphase.Beginn = Bauphase.Ende Then
                        strMsg &= "am: " & Bauphase.Beginn.ToString("dd.MM.")
                     Else
                        strMsg &= "im Zeitraum: " & Bauphase.Beginn.ToString("dd.MM.") & "-" & Bauphase.Ende.ToString("dd.MM.")
                     End If
                     strMsg &= " bereits Lohnwerte in der Nachkalkulation vorliegen." & vbCrLf
                     ' The result is shown as a booking count, e.g. 3 gives "(betrifft: 3
                     ' Buchungen)", and the first blocked successor ends the check.
                     If intCheckResult = 1 Then
                        strMsg &= "(betrifft eine Buchung) "
                     Else
                        strMsg &= "(betrifft: " & intCheckResult.ToString & " Buchungen) "
                     End If
                     MessageBox.Show(strMsg, "Prüfe Lohnwerte...", MessageBoxButton.OK, MessageBoxImage.Error)
                     Return False
                  End If
               End If
            Next
         End If

         ' Reached when no check found wage values, including when no check was needed.
         Return True

      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
         Return False
      End Try

   End Function


End Class
End Namespace
