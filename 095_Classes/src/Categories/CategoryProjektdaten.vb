' Puts a fixed project number and a date window into named query parameters with a matching WHERE
' clause, then passes both to a data-access load.
Imports Common.VB.Classes

Namespace Categories
    Public Class CategoryProjektdaten

        Public Shared Sub GetDataProjektdaten(pDA As DataAccess)
            Dim aParaDict = New Dictionary(Of String, Object)
            aParaDict.Add("PrjNrSelected", "171127-A")
            aParaDict.Add("DatumMin", DateSerial(2017, 12, 6))
            aParaDict.Add("DatumMax", DateSerial(2017, 12, 7))
            Dim aWhere As String = String.Empty
            aWhere = aWhere & " WHERE (PrjNr = @PrjNrSelected)"
            ' Each @name in this clause must equal a key in aParaDict.
            aWhere = aWhere & " AND (Datum >= @DatumMin AND Datum <= @DatumMax)"

            DataClasses.Plan_Projektdaten.GetProjektdaten(pDA, aWhere, aParaDict, "TblPrjDaten", False)

        End Sub

    End Class
End Namespace
