' Reads invoices by building a select over those columns in _Columns that PropFilterIn allows,
' running it through DataAccess and copying each row into a RechausRechnung. Properties whose
' columns were not selected keep their defaults (0 or Nothing).
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Reads the outgoing invoices (table Rechaus_Rechnungen). PropFilterIn names the properties to read; empty reads all.
    ''' </summary>
    Public Class RechausRechnungRepository
        ''' <summary>
        ''' Only these names can reach the SQL text. A PropFilterIn entry not listed here is
        ''' dropped, and the column order always follows this array.
        ''' </summary>
        Private Shared ReadOnly _Columns As String() = {NameOf(RechausRechnung.RecordNr), NameOf(RechausRechnung.Datum),
            NameOf(RechausRechnung.RepPrj), NameOf(RechausRechnung.RepPrjNr), NameOf(RechausRechnung.Rechnungsart)}

        Private ReadOnly _DA As DataAccess

        Public ReadOnly Property PropFilterIn As New List(Of String)

        Public Sub New(pDA As DataAccess)
            _DA = pDA
        End Sub

        ''' <summary>
        ''' All invoices; on error Nothing with the message in prefstrErrMsg.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of RechausRechnung)
            prefstrErrMsg = ""
            Try
                ' Example: PropFilterIn = {"Datum", "RecordNr"} gives cols = {"RecordNr", "Datum"}
                ' and the query select [RecordNr], [Datum] from the invoice table.
                Dim cols = _Columns.Where(Function(c) PropFilterIn.Count = 0 OrElse PropFilterIn.Contains(c)).ToList
                Dim ds = _DA.DBSelectDS("Rechaus", "select [" & String.Join("], [", cols) & "] from " & _DA.GetTableName("Rechaus", "Rechnungen"), Nothing)
                Dim result As New List(Of RechausRechnung)
                For Each row As DataRow In ds.Tables(0).Rows
                    Dim r As New RechausRechnung
                    If cols.Contains(NameOf(r.RecordNr)) Then r.RecordNr = DataAccess.CInt(row(NameOf(r.RecordNr)))
                    If cols.Contains(NameOf(r.Datum)) Then r.Datum = DataAccess.CDate(row(NameOf(r.Datum)))
                    If cols.Contains(NameOf(r.RepPrj)) Then r.RepPrj = DataAccess.CStr(row(NameOf(r.RepPrj)))
                    If cols.Contains(NameOf(r.RepPrjNr)) Then r.RepPrjNr = DataAccess.CStr(row(NameOf(r.RepPrjNr)))
                    If cols.Contains(NameOf(r.Rechnungsart)) Then r.Rechnungsart = DataAccess.CStr(row(NameOf(r.Rechnungsart)))
                    result.Add(r)
                Next
                Return result
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
                ' A failure returns Nothing rather than an empty list, so callers must check the
                ' message or test for Nothing.
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
