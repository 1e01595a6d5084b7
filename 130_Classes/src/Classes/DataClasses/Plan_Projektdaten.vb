' Reads rows of the Projektdaten table in the Plan database into Plan_Projektdaten objects,
' optionally narrowed by SQL and parameters from the caller. GetProjektdaten assembles a SELECT
' with a table alias, runs it through DataAccess and hands each row to InitByDataRow, which
' converts every column with the DataAccess helpers.
Imports Common.VB.Classes

Namespace Classes.DataClasses

    Public Class Plan_Projektdaten

        Public Const DBNAME As String = "Plan"
        Public Const TABLENAME As String = "Projektdaten"

#Region "Properties"

        Public Property GUID As String
        Public Property Reparatur As Boolean
        Public Property PrjNr As String
        Public Property Datum As Date
        Public Property Nummer As String
        Public Property StdPrjIndex As Long

#End Region

#Region "Functions"

        Private Sub InitByDataRow(ByVal pRow As DataRow)

            Me.GUID = DataAccess.CStr(pRow("GUID"))
            Me.Reparatur = DataAccess.CBool(pRow("Reparatur"))
            Me.Nummer = DataAccess.CStr(pRow("Nummer"))
            Me.PrjNr = DataAccess.CStr(pRow("PrjNr"))
            ' The two-argument If shows that CDate yields a nullable value here; a database null
            ' becomes the 1900 fallback that Nachka_Lohnwert also uses.
            Me.Datum = If(DataAccess.CDate(pRow("Datum")), #1/1/1900#)
            Me.StdPrjIndex = DataAccess.CLng(pRow("StdPrjIndex"))

        End Sub

        Public Shared Function GetProjektdaten(ByVal pDA As DataAccess,
                                               Optional pstrAdditionalSQL As String = "",
                                               Optional pdicParams As Dictionary(Of String, Object) = Nothing,
                                               Optional ByVal pstrTblAlias As String = "") As List(Of Plan_Projektdaten)

            GetProjektdaten = New List(Of Plan_Projektdaten)

            Dim arrReturn As New List(Of Plan_Projektdaten)

            ' The default alias is TblPrjDaten, and every selected column is qualified with it:
            ' alias "P" produces "select P.GUID, P.Reparatur, ... from <table> as P". Any
            ' pstrAdditionalSQL must use the same alias.
            If String.IsNullOrEmpty(pstrTblAlias) Then pstrTblAlias = "TblPrjDaten"

            'Holen aller Tabelleneinträge
            Dim sqlSelect As String

            sqlSelect = "select " & pstrTblAlias & ".GUID, " & pstrTblAlias & ".Reparatur, " & pstrTblAlias & ".PrjNr, " & pstrTblAlias & ".Datum, "
            sqlSelect &= pstrTblAlias & ".Nummer, " & pstrTblAlias & ".StdPrjIndex from " & pDA.GetFullTableName(DBNAME, TABLENAME) & " as " & pstrTblAlias

            ' The extra text follows the alias after a space, so joins, WHERE or ORDER BY clauses
            ' can follow, with pdicParams supplying values for any parameters they contain.
            If Not String.IsNullOrEmpty(pstrAdditionalSQL) Then
                sqlSelect &= " " & pstrAdditionalSQL
            End If

            Dim dtblResult As DataSet = pDA.DBSelectDS(DBNAME, sqlSelect, pdicParams)
            For Each dRow As DataRow In dtblResult.Tables(0).Rows
                Dim tmp As New Plan_Projektdaten
                tmp.InitByDataRow(dRow)
                arrReturn.Add(tmp)
            Next

            Return arrReturn
        End Function

#End Region

    End Class

End Namespace
