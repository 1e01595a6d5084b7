' Holds one row of the Fremdleistung table in the Nachka database and loads such rows.
' GetFremdleistung builds a select of all thirteen columns under a table alias, appends any caller
' SQL and runs it through DataAccess.DBSelectDS. It then turns each row of the first result table
' into an object via InitByDataRow.
Imports System.Linq
Imports Common.Classes
Imports Common.VB.Classes
Imports System.Collections.Generic
Namespace DataClasses

    Public Class Nachka_Fremdleistung
        Public Const DBNAME As String = "Nachka"
        Public Const TABLENAME As String = "Fremdleistung"

        Public Property RecordNr As Integer
        Public Property Datum As Date
        Public Property PrjNr As String
        Public Property Subunternehmer As String
        Public Property RechnungNr As String
        Public Property RechnungBetrag As Double
        Public Property Notizen As String
        Public Property Titel As String
        Public Property PosNr As String
        Public Property PrjRecNr As Integer
        Public Property Reparatur As Boolean
        Public Property ImpoFIBU As Boolean
        Public Property ArchivDMSGUID As String


        ''' <summary>
        ''' pstrAdditionalSQL is placed unchanged after the from clause, so it can add a where, join
        ''' or order by that refers to the alias, with its parameter values in pdicParams.
        ''' </summary>
        Public Shared Function GetFremdleistung(pDA As DataAccess, Optional pstrAdditionalSQL As String = "", Optional pdicParams As Dictionary(Of String, Object) = Nothing, Optional pstrTblAlias As String = "") As List(Of Nachka_Fremdleistung)

            Dim result As New List(Of Nachka_Fremdleistung)
            Dim resultTemp As New List(Of Nachka_Fremdleistung)

            ' Without an alias the table is named TblFremdleistung, and any pstrAdditionalSQL
            ' passed without an alias must use that name.
            If String.IsNullOrEmpty(pstrTblAlias) Then pstrTblAlias = "TblFremdleistung"

            ' Columns are selected without as-aliases, so the result columns keep their plain
            ' names, which InitByDataRow reads.
            Dim sqlSelect As String = "select " & pstrTblAlias & ".RecordNr, " _
                                      & pstrTblAlias & ".Datum, " _
                                      & pstrTblAlias & ".PrjNr, " _
                                      & pstrTblAlias & ".Subunternehmer, " _
                                      & pstrTblAlias & ".RechnungNr, " _
                                      & pstrTblAlias & ".RechnungBetrag, " _
                                      & pstrTblAlias & ".Notizen, " _
                                      & pstrTblAlias & ".Titel, " _
                                      & pstrTblAlias & ".PosNr, " _
                                      & pstrTblAlias & ".PrjRecNr, " _
                                      & pstrTblAlias & ".Reparatur, " _
                                      & pstrTblAlias & ".ImpoFIBU, " _
                                      & pstrTblAlias & ".ArchivDMSGUID"

            sqlSelect &= " from " & pDA.GetFullTableName(Nachka_Fremdleistung.DBNAME, Nachka_Fremdleistung.TABLENAME) &
                         " As " & pstrTblAlias

            If Not String.IsNullOrEmpty(pstrAdditionalSQL) Then sqlSelect &= " " & pstrAdditionalSQL

            Dim dsTag As DataSet = pDA.DBSelectDS(Nachka_Fremdleistung.DBNAME, sqlSelect, pdicParams)

            ' Only the first table of the data set is read, and with no matching rows the returned
            ' list is empty.
            For Each Row As DataRow In dsTag.Tables(0).Rows
                Dim Fremdleistung As New Nachka_Fremdleistung
                Fremdleistung.InitByDataRow(Row)
                resultTemp.Add(Fremdleistung)
            Next

            result = resultTemp
            Return result

        End Function

        ''' <summary>
        ''' Befüllt die Properties mit den Daten der übergebenen Row
        ''' </summary>
        Private Sub InitByDataRow(pRow As DataRow)
            RecordNr = DataAccess.CInt(pRow("RecordNr"))
            ' When DataAccess.CDate yields Nothing, the date built on this line is used instead,
            ' so Datum always holds a value.
            Datum = If(DataAccess.CDate(pRow("Datum")), New Date(1900, 1, 1))
            ' PrjNr is the only text field that is trimmed; the others keep whatever
            ' DataAccess.CStr returns.
            PrjNr = DataAccess.CStr(pRow("PrjNr")).Trim
            Subunternehmer = DataAccess.CStr(pRow("Subunternehmer"))
            RechnungNr = DataAccess.CStr(pRow("RechnungNr"))
            RechnungBetrag = DataAccess.CDbl(pRow("RechnungBetrag"))
            Notizen = DataAccess.CStr(pRow("Notizen"))
            Titel = DataAccess.CStr(pRow("Titel"))
            PosNr = DataAccess.CStr(pRow("PosNr"))
            PrjRecNr = DataAccess.CInt(pRow("PrjRecNr"))
            Reparatur = DataAccess.CBool(pRow("Reparatur"))
            ImpoFIBU = DataAccess.CBool(pRow("ImpoFIBU"))
            ArchivDMSGUID = DataAccess.CStr(pRow("ArchivDMSGUID"))
        End Sub

    End Class
End Namespace
