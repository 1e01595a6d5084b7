Imports System.Data.SqlClient

Namespace PlanData
Partial Public Class ProjektData

    ''' <summary>
    ''' Stores the notes of a planning day (Plan_Notizen, one row per day, read by GetDataNotizen): the day's row is
    ''' replaced.
    ''' </summary>
    Public Shared Sub SetDataNotizen(ByVal pdatDatum As Date, ByVal pstrNotizen As String)
        Using objCon As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            objCon.Open()
            Using objCmd As New SqlCommand("DELETE FROM Plan_Notizen WHERE Datum = @Datum; INSERT INTO Plan_Notizen (Datum, Notizen) VALUES (@Datum, @Notizen)", objCon)
                objCmd.Parameters.AddWithValue("@Datum", pdatDatum.Date)
                objCmd.Parameters.AddWithValue("@Notizen", If(pstrNotizen, String.Empty))
                objCmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
End Namespace
