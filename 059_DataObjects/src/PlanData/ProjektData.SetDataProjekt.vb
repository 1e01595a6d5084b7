' Writes one project's planning for one day to Plan_Projektdaten by deleting that day's rows for
' the PrjNr and Reparatur pair, then inserting one row per loaded position, all on one connection.
' The project is looked up before the delete. Its positions are changed in place when their GUID
' or BZPGUID is empty, so the objects keep the values that were stored. Any exception is shown in
' a message box and not passed on.
Imports System.Data.SqlClient
Imports Common.VB.Dialogs

Namespace PlanData
Partial Public Class ProjektData

    ''' <summary>
    ''' Saves the day's planning of a project: its rows of that day in Plan_Projektdaten are replaced by the positions
    ''' (employees, vehicles, machines) that the project holds in AppSettings.Projekte. A project that is not loaded
    ''' leaves the day without rows. Positions without a BZP GUID get pstrBZPGUID; with pbolPlanerEdit the position
    ''' pstrGUID (all positions when pstrGUID is Nothing) is stamped as edited by the planner (PlanerEdit).
    ''' </summary>
    Public Shared Sub SetDataProjekt(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean, ByVal pdatDatum As Date,
                                     Optional ByVal pstrGUID As String = Nothing, Optional ByVal pstrBZPGUID As String = Nothing,
                                     Optional ByVal pbolPlanerEdit As Boolean = False)
        Try
            ' Find returns the first project whose PrjNr and Reparatur both match; when Projekte
            ' is Nothing, the ?. operator yields Nothing instead of failing.
            Dim objProjekt = AppSettings.Projekte?.Find(Function(p) p.PrjNr = pstrPrjNr AndAlso p.Reparatur = pbolReparatur)

            Using objCon As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                objCon.Open()
                Using objCmd As New SqlCommand("DELETE FROM Plan_Projektdaten WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur AND Datum = @Datum", objCon)
                    objCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
                    objCmd.Parameters.AddWithValue("@Reparatur", pbolReparatur)
                    ' Only the date part is passed, so a time in pdatDatum does not change which
                    ' day is cleared or written.
                    objCmd.Parameters.AddWithValue("@Datum", pdatDatum.Date)
                    objCmd.ExecuteNonQuery()
                End Using
                ' The delete has already run, so leaving here empties the day; the Using blocks
                ' still close the connection.
                If IsNothing(objProjekt) OrElse IsNothing(objProjekt.ItemsSource) Then Exit Sub

                For Each objPos As DataObjects.DataObjectProjektPosition In objProjekt.ItemsSource
                    ' The new GUID is stored in the position itself, so a later save of the same
                    ' day writes the same GUID again.
                    If String.IsNullOrEmpty(objPos.GUID) Then objPos.GUID = Guid.NewGuid.ToString
                    If String.IsNullOrEmpty(objPos.BZPGUID) Then objPos.BZPGUID = pstrBZPGUID
                    Using objCmd As New SqlCommand("INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur, StdPrjIndex, PlanerEdit) " &
                                                   "VALUES (@GUID, @PrjNr, @Datum, @FM_Index, @Nummer, @BL, @TL, @VM, @NM, @Typ, @BZPGUID, @Bezeichnung, @Reparatur, @StdPrjIndex, @PlanerEdit)", objCon)
                        With objCmd.Parameters
                            .AddWithValue("@GUID", objPos.GUID)
                            .AddWithValue("@PrjNr", pstrPrjNr)
                            .AddWithValue("@Datum", pdatDatum.Date)
                            .AddWithValue("@FM_Index", objPos.FM_Index)
                            ' A Nothing value would leave the parameter without a value, so
                            ' DBNull.Value is sent instead and the column gets NULL.
                            .AddWithValue("@Nummer", If(objPos.Nummer, CObj(DBNull.Value)))
                            .AddWithValue("@BL", objPos.BL)
                            .AddWithValue("@TL", objPos.TL)
                            .AddWithValue("@VM", objPos.VM)
                            .AddWithValue("@NM", objPos.NM)
                            .AddWithValue("@Typ", objPos.Typ.ToString)
                            .AddWithValue("@BZPGUID", If(objPos.BZPGUID, CObj(DBNull.Value)))
                            .AddWithValue("@Bezeichnung", If(objPos.Name, CObj(DBNull.Value)))
                            .AddWithValue("@Reparatur", pbolReparatur)
                            .AddWithValue("@StdPrjIndex", objPos.StdPrjIndex)
                            ' Example: with pbolPlanerEdit True and pstrGUID "A", only the
                            ' position whose GUID is "A" gets the current time and the others get
                            ' NULL. With pbolPlanerEdit False every row gets NULL, because the old
                            ' stamps were removed with the deleted rows.
                            .AddWithValue("@PlanerEdit", If(pbolPlanerEdit AndAlso (pstrGUID Is Nothing OrElse pstrGUID = objPos.GUID), CObj(Date.Now), DBNull.Value))
                        End With
                        objCmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
End Namespace
