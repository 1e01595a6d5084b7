' Creates master-data rows in two steps. InsertStammdatenKey runs a fixed INSERT that sets only
' the key passed as @Key plus placeholder values. Each Insert method then calls the update for its
' type to write the remaining fields. The update runs only when the key insert returned True.
Imports System.Data.SqlClient
Imports Common.VB.Dialogs

Namespace PlanData
Partial Public Class ProjektData

    ''' <summary>
    ''' New master data (Stammdaten, mode Insert): the row is created under the key that the view gave it (KO_Index,
    ''' StdPrjIndex, RecordNr), then filled by the same update as an edit.
    ''' </summary>
    Private Shared Function InsertStammdatenKey(ByVal pstrSQL As String, ByVal pobjKey As Object) As Boolean
        Try
            Using objCon As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                objCon.Open()
                Using objCmd As New SqlCommand(pstrSQL, objCon)
                    ' The SQL type of the key is inferred from the runtime type of pobjKey.
                    objCmd.Parameters.AddWithValue("@Key", pobjKey)
                    objCmd.ExecuteNonQuery()
                End Using
            End Using
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            ' False keeps the caller from running the update on a row that was not created.
            Return False
        End Try
    End Function

    Public Shared Sub InsertKolonne(ByVal pKolonne As DataObjectKolonne)
        If InsertStammdatenKey("INSERT INTO Plan_Kolonne (KO_Index, Bezeichnung, Kurzbezeichnung) VALUES (@Key, '', '')", pKolonne.KO_Index) Then UpateKolonne(pKolonne)
    End Sub

    Public Shared Sub InsertProjektStandard(ByVal pProjektStandard As DataObjectProjektStandard)
        If InsertStammdatenKey("INSERT INTO Plan_BZP_ProjekteStandard (StdPrjIndex, Bezeichnung, KurzBezeichnung, Fix) VALUES (@Key, '', '', 'FALSE')", pProjektStandard.StdPrjIndex) Then UpateProjektStandard(pProjektStandard)
    End Sub

    Public Shared Sub InsertLohnart(ByVal pLohnArt As DataObjectLohnart)
        If InsertStammdatenKey("INSERT INTO Nachka_Lohnarten (RecordNr) VALUES (@Key)", pLohnArt.RecordNr) Then UpateLohnArt(pLohnArt)
    End Sub

    Public Shared Sub InsertMitarbeiter(ByVal pMitarbeiter As DataObjectMitarbeiter)
        ' Aktiv 'TRUE' is only a starting value, because UpdateMitarbeiter then writes Aktiv from
        ' pMitarbeiter.Aktiv.
        If InsertStammdatenKey("INSERT INTO SMitarb_Stammdaten (RecordNr, Aktiv) VALUES (@Key, 'TRUE')", pMitarbeiter.RecordNr) Then UpdateMitarbeiter(pMitarbeiter)
    End Sub

End Class
End Namespace
