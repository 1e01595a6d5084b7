' Loads planning reference data: holiday periods from an XML holiday calendar, crews with
' per-employee membership flags, and wage types. It also writes booked hours from Nachka_Lohnwerte
' into project positions the caller passes in. Every database member opens its own SqlConnection
' from AppSettings.ConnectionString_SQLClient and reads whole tables into DataSets, then matches
' rows in memory with DataTable.Select. GetDataLohnwerte relies on AppSettings.MitarbeiterAll,
' Lohnarten, ProjektListStandard and SelectedDate being filled beforehand, and changes the given
' positions in place.
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.IO
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports DataObjects

Namespace PlanData
Partial Public Class ProjektData

#Region "Typtag für XML-Datei ferienkalender zu Ermittlung der Feriendaten"
    ''' <summary>
    ''' Gets the file path from GetFerienkalenderXMLFilePath(pstrNKZ) and selects "ferien" elements
    ''' whose land attribute equals pintBundeslandIndex. When pintJahr is above 0, the jahr
    ''' attribute must match as well; the default of 0 returns every year.
    ''' </summary>
    Public Overloads Shared Function GetDataFerienkalender(ByVal pstrNKZ As String, ByVal pintBundeslandIndex As Integer, Optional ByVal pintJahr As Integer = 0) As List(Of DataObjectFerienkalender)

        Dim listFKal = New List(Of DataObjectFerienkalender)
        Try
            Dim fn As String = GetFerienkalenderXMLFilePath(pstrNKZ)
            ' A missing calendar file is not an error; the caller simply gets an empty list.
            If File.Exists(fn) Then
                Dim xmlData As XDocument = XDocument.Load(fn)

                If pintJahr > 0 Then
                    ' CInt on the land and jahr attribute values runs while the For Each
                    ' enumerates the query. A missing or non-numeric attribute therefore throws
                    ' inside the loop and ends in the Catch, which returns an empty list.
                    Dim q = From p In xmlData.Descendants("ferien")
                            Where CInt(p.Attribute("land").Value) = pintBundeslandIndex _
                            And CInt(p.Attribute("jahr").Value) = pintJahr
                            Select datumvon = p.Attribute("datumvon"),
                                   datumbis = p.Attribute("datumbis"),
                                   bez = p.Attribute("bez")

                    For Each xdat In q

                        Dim datumvon As DateTime
                        Dim datumbis As DateTime
                        ' The attributes are converted to strings and parsed with the current
                        ' culture. An entry is added only when both dates parse, so an entry with
                        ' an unreadable or missing date is dropped without affecting the others.
                        If DateTime.TryParse(xdat.datumvon, datumvon) AndAlso
                            DateTime.TryParse(xdat.datumbis, datumbis) Then
                            listFKal.Add(New DataObjectFerienkalender With {.DatumVon = datumvon, .DatumBis = datumbis, .Bezeichnung = xdat.bez})
                        End If
                    Next

                Else
                    ' Same projection as the year branch, filtered by land only.
                    Dim q = From p In xmlData.Descendants("ferien")
                            Where CInt(p.Attribute("land").Value) = pintBundeslandIndex
                            Select datumvon = p.Attribute("datumvon"),
                                   datumbis = p.Attribute("datumbis"),
                                   bez = p.Attribute("bez")

                    For Each xdat In q

                        Dim datumvon As DateTime
                        Dim datumbis As DateTime
                        If DateTime.TryParse(xdat.datumvon, datumvon) AndAlso
                            DateTime.TryParse(xdat.datumbis, datumbis) Then
                            listFKal.Add(New DataObjectFerienkalender With {.DatumVon = datumvon, .DatumBis = datumbis, .Bezeichnung = xdat.bez})
                        End If
                    Next

                End If

            End If
            Return listFKal

        Catch ex As Exception
            ' Any failure, including a malformed XML file, yields an empty list rather than an
            ' exception.
            Return New List(Of DataObjectFerienkalender)

        End Try

    End Function

#End Region

#Region "Loader: Kolonnen"
    ''' <summary>
    ''' Lade alle Kolonnen aus Tabelle Plan_Kolonne
    ''' </summary>
    Public Overloads Shared Function GetDataKolonnen(ByVal pbolVorauswahlKeine As Boolean) As List(Of DataObjectKolonne)
        Try
            Dim mylist = New List(Of DataObjectKolonne)
            Dim tmpDataSetKolonnen = New DataSet
            Dim tmpDataSetMA = New DataSet
            Dim tmpDataSetKoMa = New DataSet
            ' All three tables are loaded over one connection before any matching, so the nested
            ' loops below work only on in-memory DataSets.
            Using conn As SqlConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmKolonnen As SqlCommand = New SqlCommand("SELECT * FROM Plan_Kolonne ORDER BY Bezeichnung", conn)
            ' Only active employees are read. Every crew receives a list of all of them, so the
            ' result holds crews × active employees employee objects.
            Dim cmMitarbeiter As SqlCommand = New SqlCommand("SELECT * FROM SMitarb_Stammdaten WHERE Aktiv = 'TRUE' ORDER BY Name1", conn)
            Dim cmKoMa As SqlCommand = New SqlCommand("SELECT * FROM Plan_Kolonne_Mitarbeiter", conn)
            Dim daKolonnen As New SqlDataAdapter(cmKolonnen)
            Dim daMitarbeiter As New SqlDataAdapter(cmMitarbeiter)
            Dim daKoMa As New SqlDataAdapter(cmKoMa)
            conn.Open()
            daKolonnen.Fill(tmpDataSetKolonnen)
            daMitarbeiter.Fill(tmpDataSetMA)
            daKoMa.Fill(tmpDataSetKoMa)
            conn.Close()
            End Using

            ' The "keine" placeholder with KO_Index 0 is inserted ahead of the crews, which keep
            ' their Bezeichnung order from the query.
            If pbolVorauswahlKeine Then
                mylist.Add(New DataObjectKolonne With {.KO_Index = 0, .Bezeichnung = "keine", .Kurzbezeichnung = "", .Mitarbeiter = New List(Of DataObjectMitarbeiter)})
            End If

            For Each dr As DataRow In tmpDataSetKolonnen.Tables(0).Rows
                Dim intTmpKoIndex As Integer = CInt(dr("KO_Index"))


                ' Fresh employee objects are built per crew, so setting Checked for one crew never
                ' changes another crew's list.
                Dim tmpListMA As List(Of DataObjectMitarbeiter) = New List(Of DataObjectMitarbeiter)
                For Each dr1 As DataRow In tmpDataSetMA.Tables(0).Rows
                    Dim tmpMA As DataObjectMitarbeiter = New DataObjectMitarbeiter With {.Name1 = dr1("Name1"), .Nummer = dr1("Nummer")}
                    ' An employee is marked as a member when the link table has a row for this
                    ' crew index and employee number. For example, crew KO_Index 3 checks employee
                    ' Nummer "12" only if Plan_Kolonne_Mitarbeiter contains (3, '12').
                    If tmpDataSetKoMa.Tables(0).Select("KO_Index = " & intTmpKoIndex.ToString & " AND Nummer = '" & dr1("Nummer") & "'").Length > 0 Then
                        tmpMA.Checked = True
                    Else
                        tmpMA.Checked = False
                    End If
                    tmpListMA.Add(tmpMA)
                Next

                mylist.Add(New DataObjectKolonne With {.KO_Index = CInt(dr("KO_Index")), .Bezeichnung = dr("Bezeichnung"), .Kurzbezeichnung = dr("Kurzbezeichnung"), .Mitarbeiter = tmpListMA})
            Next


            Return mylist

        Catch ex As Exception
            ' On any error the whole result is empty, including the "keine" placeholder.
            Return New List(Of DataObjectKolonne)

        End Try

    End Function
#End Region

#Region "Loader: Lohnarten (generell)"
    ''' <summary>
    ''' Lade alle Lohnarten aus Tabelle Nachka_Lohnarten
    ''' </summary>

    Public Overloads Shared Function GetDataLohnarten() As ObservableCollection(Of DataObjectLohnart)
        ' Declared outside the Try so that the Finally block can close it.
        Dim conn As SqlConnection = Nothing
        Try
            Dim myCollection = New ObservableCollection(Of DataObjectLohnart)
            Dim tmpDataSet = New DataSet
            conn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmLohnarten As SqlCommand = New SqlCommand("SELECT * FROM Nachka_Lohnarten ORDER BY Reihenfolge, Bezeichnung", conn)
            Dim da As New SqlDataAdapter
            conn.Open()
            da.SelectCommand = cmLohnarten
            da.Fill(tmpDataSet)

            ' Set once any row has a NULL Reihenfolge; it triggers the write-back below.
            Dim isFirst As Boolean = False
            For Each dr As DataRow In tmpDataSet.Tables(0).Rows()
                Dim reihenfolge As Integer
                If IsDBNull(dr("Reihenfolge")) Then
                    ' In memory a NULL order becomes 9999, while the database is given 99 further
                    ' down. With SQL Server's ascending order, NULL rows come first in this load
                    ' despite the 9999.
                    reihenfolge = 9999
                    isFirst = True
                Else
                    reihenfolge = dr("Reihenfolge")
                End If
                Dim isDefault As Boolean = False
                Dim ltyp As Integer = 0
                ' The IsDefault and LohnartTyp columns are read only when the table contains them;
                ' otherwise the values stay False and 0.
                If tmpDataSet.Tables(0).Columns.IndexOf("IsDefault") > 0 Then
                    If IsDBNull(dr("IsDefault")) Then
                        isDefault = False
                    Else
                        isDefault = CBool(dr("IsDefault"))
                    End If
                End If


                If tmpDataSet.Tables(0).Columns.IndexOf("LohnartTyp") > 0 Then
                    If IsDBNull(dr("LohnartTyp")) Then
                        ltyp = 0
                    Else
                        ltyp = CInt(dr("LohnartTyp"))
                    End If
                End If

                ' Hours start at 0 for every wage type. A NULL StundenNichtRechnen is read as
                ' False.
                myCollection.Add(New DataObjectLohnart With {.RecordNr = CInt(dr("RecordNr")), .Nummer = dr("Nummer"), .Bezeichnung = dr("Bezeichnung"),
                                                             .Stunden = 0, .Reihenfolge = reihenfolge, .LohnartTyp = ltyp,
                                                             .StundenNichtRechnen = CBool(IIf(IsDBNull(dr("StundenNichtRechnen")), False, dr("StundenNichtRechnen"))), .IsDefault = isDefault})
            Next

            ' After reading, NULL orders are stored as 99 over the still-open connection, so later
            ' loads no longer see NULLs.
            If isFirst Then
                Dim dataCmd As New SqlCommand("Update Nachka_Lohnarten SET Reihenfolge = 99 where Reihenfolge IS NULL", conn)
                dataCmd.ExecuteNonQuery()
            End If

            Return myCollection

        Catch ex As Exception
            ' Unlike the other loaders, this one shows an error dialog before returning an empty
            ' collection.
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return New ObservableCollection(Of DataObjectLohnart)

        Finally
            ' Closes the connection only if it is still open, whether the method returned normally
            ' or through the Catch.
            If conn.State = ConnectionState.Open Then
                conn.Close() : conn = Nothing
            End If
        End Try

    End Function
#End Region

#Region "Loader: Lohnwerte (generell)"
    ''' <summary>
    ''' Lade Lohnwerte für Projekte aus Tabelle Nachka_Lohnwerte
    ''' </summary>
    Public Shared Sub GetDataLohnwerte(pProjekte As List(Of DataObjectProjekt), ByRef prefstrErrMsg As String,
                                       Optional pdatVon As Nullable(Of DateTime) = Nothing, Optional pdatBis As Nullable(Of DateTime) = Nothing)
        ' An empty message on return means success; errors are reported only through this
        ' parameter and never thrown.
        prefstrErrMsg = ""
        Try
            Dim strWhere As String = "SELECT * FROM Nachka_Lohnwerte WHERE "
            ' With neither date given, only AppSettings.SelectedDate is read. Otherwise the
            ' inclusive range from pdatVon to pdatBis is read, and both must then have values,
            ' because .Value on an empty date throws into the Catch.
            If IsNothing(pdatVon) And IsNothing(pdatBis) Then
                strWhere &= "Datum = '" & AppSettings.SelectedDate.ToString("dd.MM.yyyy") & "'"
            Else
                strWhere &= "Datum >= '" & pdatVon.Value.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatBis.Value.ToString("dd.MM.yyyy") & "'"
            End If
            Dim tmpDataSetLW = New DataSet
            Using conn As SqlConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmLohnwerte As SqlCommand = New SqlCommand(strWhere, conn)
            Dim da As New SqlDataAdapter
            conn.Open()
            da.SelectCommand = cmLohnwerte
            da.Fill(tmpDataSetLW)
            conn.Close()
            End Using

            ' With no hour rows the method returns before any reset, so the positions keep
            ' whatever hours they already had.
            If tmpDataSetLW.Tables(0).Rows.Count = 0 Then Exit Sub
            ' --- Lohnwerte und -arten durchgehen
            For Each pr As DataObjectProjekt In pProjekte

                ' --- nur reine Projekte 
                Dim tmpPrjnr As String = pr.PrjNr
                Dim tmpPrjReparatur As Boolean = pr.Reparatur

                ' Regular projects are summed per wage type. The Continue For at the end of this
                ' branch keeps them out of the special-project branch below.
                If tmpPrjnr <> "99999999" Then

                    For Each dop As DataObjectProjektPosition In pr.ItemsSource

                        ' --- nur reine Mitarbeiter
                        If dop.Typ = Settings.PositionTyp.Mitarbeiter Then

                            ' --- reset
                            dop.Stunden = 0
                            ' Hours are zeroed before summing so that repeated calls do not
                            ' accumulate.
                            For Each le As DataObjectLohnart In dop.StdLohnart
                                le.Stunden = 0
                            Next

                            ' These positions are reset to zero but never filled.
                            If dop.Nummer = "9999" Then Continue For

                            ' --- suche den kompletten Eintrag
                            Dim tmpMa As DataObjectMitarbeiter = AppSettings.MitarbeiterAll.Find(Function(x) x.Nummer = dop.Nummer)
                            ' Positions whose employee number is not in AppSettings.MitarbeiterAll
                            ' stay at zero.
                            If IsNothing(tmpMa) Then Continue For

                            Dim tmpName As String = tmpMa.Name1
                            Dim tmpRecNr As Integer = tmpMa.RecordNr

                            ' --- suche in Lohnwertliste nach Sätzen, die Projekt + Name1 + Datum entsprechen
                            Dim tmpdatum As Date = AppSettings.SelectedDate
                            ' In range mode each position is matched on its own Datum; otherwise
                            ' SelectedDate is used for all of them.
                            If Not IsNothing(pdatVon) And Not IsNothing(pdatBis) Then
                                tmpdatum = dop.Datum
                            End If
                            ' Single quotes in the project number are doubled so the DataTable
                            ' filter expression stays valid.
                            Dim rowsLW As DataRow() = tmpDataSetLW.Tables(0).Select("PrjNr = '" & Replace(tmpPrjnr, "'", "''") & "' AND MitarbeiterRecNr = " & tmpRecNr.ToString & " AND Datum = '" & tmpdatum.ToString("dd.MM.yyyy") & "'")
                            If rowsLW.Count > 0 Then
                                For Each row As DataRow In rowsLW
                                    Dim tmpImpoZeitApp As Boolean = DataAccess.CBool(row("ImpoZeitApp"))
                                    ' --- Durchlauf Stunden_1 bis Stunden_10 (bislang maximale Anzahl Lohnarten je Tabellen-Datensatz: 10 Lohnarten)
                                    For i As Integer = 1 To 10
                                        ' Each row carries up to ten Stunden_i/LohnartRecNr_i
                                        ' pairs, and slots with zero hours are skipped. For
                                        ' example, Stunden_2 = 3.5 with LohnartRecNr_2 = 7 adds
                                        ' 3.5 to the position's wage type with RecordNr 7 and to
                                        ' dop.Stunden.
                                        Dim tmpStunden As Single = DataAccess.CDbl(row("Stunden_" & i.ToString))
                                        If tmpStunden <> 0 Then
                                            ' --- berechne
                                            Dim tmpLohnartRecNr As Integer = DataAccess.CInt(row("LohnartRecNr_" & i.ToString))
                                            ' --- jetzt wird es etwas kurios, da hier plötzlich bei StdLohnart Werte (Listenobjekte) bei den Eigenschaften stehen - also 
                                            ' --- ziemlich gegen den Strich!
                                            Dim tmpLohnart As DataObjectLohnart = dop.StdLohnart.Find(Function(x) x.RecordNr = tmpLohnartRecNr)
                                            If Not IsNothing(tmpLohnart) Then
                                                ' --- falls Lohnart bereits in der Liste steht
                                                tmpLohnart.Stunden += tmpStunden
                                                ' With several matching rows, the ImpoZeitApp flag
                                                ' of the last row processed remains.
                                                tmpLohnart.ImpoZeitApp = tmpImpoZeitApp
                                                dop.Stunden += tmpStunden
                                            Else
                                                ' Hours for wage types the position does not list
                                                ' are collected under one RecordNr 0 entry, created
                                                ' on first need. For example, unknown types with 2 h
                                                ' and 1.5 h give that entry 3.5 h, and both amounts
                                                ' also count toward dop.Stunden.
                                                If IsNothing(dop.StdLohnart.Find(Function(x) x.RecordNr = 0)) Then
                                                    dop.StdLohnart.Add(New DataObjectLohnart With {.RecordNr = 0, .Nummer = "0000", .Stunden = 0, .Bezeichnung = "unbekannte Lohnart"})
                                                End If
                                                dop.StdLohnart.Find(Function(x) x.RecordNr = 0).Stunden += tmpStunden
                                                dop.Stunden += tmpStunden
                                            End If
                                        End If
                                    Next
                                Next
                            End If

                        End If

                    Next

                    ' Ends work on this project so that the special branch below only ever sees
                    ' the special project number.
                    Continue For
                End If

                ' --- zusätzlich handelt es sich bei dem aktuellen Projekt um Diverses (ohne/ #99999999#)
                If pr.PrjNr = "99999999" Then
                    ' --- Lohnwerte und Maschinenwerte verarbeiten
                    For Each dom As DataObjectProjektPosition In pr.ItemsSource

                        ' --- nur reine Mitarbeiter und nicht "Hilfskolonne/ Sozialzeiten" #9999#
                        If dom.Typ = Settings.PositionTyp.Mitarbeiter AndAlso dom.Nummer <> "9999" Then

                            ' --- reset
                            dom.Stunden = 0
                            For Each le As DataObjectLohnart In dom.StdLohnart
                                le.Stunden = 0
                            Next

                            ' Hours are applied only when this index finds a standard project in
                            ' AppSettings.ProjektListStandard and a wage type named
                            ' "Maschinenstunde" exists.
                            Dim tmpStdPrjIndex = dom.StdPrjIndex

                            Dim tmpMa As DataObjectMitarbeiter = AppSettings.MitarbeiterAll.Find(Function(x) x.Nummer = dom.Nummer)
                            If IsNothing(tmpMa) Then Continue For

                            Dim tmpRecNr As Integer = tmpMa.RecordNr

                            Dim tmpdatum As Date = AppSettings.SelectedDate
                            If Not IsNothing(pdatVon) And Not IsNothing(pdatBis) Then
                                tmpdatum = dom.Datum
                            End If
                            ' tmpPrjnr here always holds the special project number, since regular
                            ' projects left through the Continue For above.
                            Dim rowsLW As DataRow() = tmpDataSetLW.Tables(0).Select("PrjNr = '" & Replace(tmpPrjnr, "'", "''") & "' AND MitarbeiterRecNr = " & tmpRecNr.ToString & " AND Datum = '" & tmpdatum.ToString("dd.MM.yyyy") & "'")

                            If rowsLW.Count > 0 Then
                                Dim tmpLWart = AppSettings.ProjektListStandard.Find(Function(x) x.StdPrjIndex = tmpStdPrjIndex)
                                If Not IsNothing(tmpLWart) Then
                                    ' The machine-hour wage type is found by its Bezeichnung text,
                                    ' not by a number.
                                    Dim tmpLArt As DataObjectLohnart = AppSettings.Lohnarten.FirstOrDefault(Function(x) x.Bezeichnung = "Maschinenstunde")
                                    If Not IsNothing(tmpLArt) Then
                                        Dim tmpLArtNr As Integer = tmpLArt.RecordNr
                                        For Each row As DataRow In rowsLW
                                            ' Only the first slot holding the machine-hour type
                                            ' counts in each row. The value is assigned, not
                                            ' added, so with rows of 4 h and then 6 h the position
                                            ' ends with 6 h.
                                            For i As Integer = 1 To 10
                                                Dim tmpLArtRecNr As Integer = DataAccess.CInt(row("LohnartRecNr_" & i.ToString))
                                                ' --- hier nur die Fälle bearbeiten, wo auch die entspr. Lohnart drin steht
                                                If tmpLArtRecNr = tmpLArtNr Then
                                                    ' --- neu: nicht mehr so mit Stunden addieren, da der SQL-Abruf bereits zu einem Datensatz und nur einfacher Projektnummer führt
                                                    Dim tmpLStunden As Single = DataAccess.CDbl(row("Stunden_" & i.ToString))
                                                    dom.Stunden = tmpLStunden
                                                    ' tmpLArt is reused for the position's own entry.
                                                    ' Matching still uses tmpLArtNr, captured earlier,
                                                    ' so a position without that entry only gets
                                                    ' dom.Stunden set.
                                                    tmpLArt = dom.StdLohnart.Find(Function(x) x.RecordNr = tmpLArtNr)
                                                    If Not IsNothing(tmpLArt) Then
                                                        tmpLArt.Stunden = tmpLStunden
                                                    End If
                                                    Exit For
                                                End If
                                            Next
                                        Next
                                    End If
                                End If
                            End If

                        End If

                    Next

                End If

            Next

        Catch ex As Exception
            ' Positions already processed before the error keep their new values; the message is
            ' built by ErrorHelper.GetErrMsg.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub
#End Region

End Class
End Namespace
