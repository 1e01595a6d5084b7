' Reads articles from the Stammdaten table of the SArtik database through a DataAccess object and
' maps each row to an Artikel. GetList runs two queries: first all article rows, then the summed
' stock per record from the Lagerd database, which it writes into Lagerbestand of the matching
' articles. GetLangtext fetches the long text of a single record on demand, since GetList does not
' load it. Both methods report errors through a ByRef message and return an empty result; only
' cancellation in GetList is rethrown.
Imports System.Data
Imports Common.VB.Classes

Namespace SuchMasken.Classes
Public Class ArtikelRepository

    Public ReadOnly Property DA As DataAccess

    Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub

    Public Shared ReadOnly Property DBName As String
        Get
            Return "SArtik"
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Stammdaten"
        End Get
    End Property

    ''' <summary>
    ''' On any exception the message goes to prefstrErrMsg and an empty string is returned, so
    ''' callers must check the message to tell an error from a record with no long text.
    ''' </summary>
    Public Function GetLangtext(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As String
        Dim tmpstrSQL As String
        Dim tmpparamsSQL As New Dictionary(Of String, Object)

        Try
            ' The record number is bound as the @RecordNr parameter rather than spliced into the
            ' SQL text.
            tmpstrSQL = "select Langtext from " & DA.GetTableName(DBName, TableName) & " where RecordNr=@RecordNr"
            tmpparamsSQL("RecordNr") = pintRecordNr

            Return DataAccess.CStr(DA.DBScalar(DBName, tmpstrSQL, tmpparamsSQL))

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return String.Empty
        End Try

    End Function
    ''' <summary>
    ''' The column names must match the select list in GetList, including EAN-Nummer, which needs
    ''' brackets there. Lagerbestand is not read here; GetList fills it later from the stock query.
    ''' </summary>
    Private Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Artikel

        Return New Artikel With {
                .ArtikelNr = DataAccess.CStr(pDataReader.Item("ArtikelNr")),
                .EAN_Nummer = DataAccess.CStr(pDataReader.Item("EAN-Nummer")),
                .GeändertWann = DataAccess.CDate(pDataReader.Item("GeändertWann")),
                .Kurztext = DataAccess.CStr(pDataReader.Item("Kurztext")),
                .Lagerpreis = DataAccess.CDbl(pDataReader.Item("Lagerpreis")),
                .MatchCode = DataAccess.CStr(pDataReader.Item("MatchCode")),
                .Mengeneinheit = DataAccess.CStr(pDataReader.Item("Mengeneinheit")),
                .NettoEK = DataAccess.CDbl(pDataReader.Item("NettoEK")),
                .Festpreis = DataAccess.CDbl(pDataReader.Item("Festpreis")),
                .RecordNr = DataAccess.CInt(pDataReader.Item("RecordNr")),
                .Streckenpreis = DataAccess.CDbl(pDataReader.Item("Streckenpreis")),
                .Warengruppe = DataAccess.CStr(pDataReader.Item("Warengruppe"))
                }

    End Function

    Public Function GetList(ByRef prefstrErrMsg As String, pCancellationToken As System.Threading.CancellationToken) As List(Of Artikel)

        Dim tmpstrSQL As String
        Dim tmpArtikelList As List(Of Artikel)
        Dim tmpLagerbestandList As List(Of Artikel)
        Dim tmpIntList As List(Of Integer)

        ' Cleared first so that a caller reusing the variable sees no stale message after a
        ' successful load.
        prefstrErrMsg = ""

        Try
            tmpstrSQL = "select ArtikelNr, [EAN-Nummer], GeändertWann, Kurztext, Lagerpreis, MatchCode, Mengeneinheit, NettoEK, Festpreis, RecordNr, Streckenpreis, Warengruppe"
            tmpstrSQL = tmpstrSQL & " from " & DA.GetTableName(DBName, TableName)

            tmpArtikelList = DA.DBSelect(DBName, tmpstrSQL, Nothing, AddressOf CreateEntityFromDataReader, pCancellationToken).OfType(Of Artikel)().ToList()

            ' With no articles there is nothing to attach stock to, so the second query is
            ' skipped.
            If tmpArtikelList.Count > 0 Then
                ' Sums Lagerbestand over all stock rows flagged 'A' per article record, joined on
                ' ArtikelNr. Records whose sum is 0 are dropped, so their Lagerbestand keeps its
                ' default of 0.
                tmpstrSQL = "select sum(lager.Lagerbestand) as [Lagermenge], artik.RecordNr from " & DA.GetFullTableName("Lagerd", "Artikel") & " as lager inner join " & DA.GetFullTableName(DBName, TableName) & " as artik on lager.ArtikelNr = artik.ArtikelNr where lager.ArtLeistKZ='A' group by artik.RecordNr having sum(lager.Lagerbestand) <> 0"

                Dim tmpAusDB = DA.DBSelectDS("Lagerd", tmpstrSQL, Nothing)

                tmpIntList = New List(Of Integer)
                For Each tmpRow As DataRow In tmpAusDB.Tables(0).Rows
                    tmpIntList.Add(DataAccess.CInt(tmpRow("RecordNr")))
                Next

                ' Sorted because List.BinarySearch in the next step only finds entries reliably in
                ' a sorted list.
                tmpIntList = (From i In tmpIntList Order By i).ToList

                ' Narrows the articles to those with a stock row. For example, with stock only for
                ' records 4 and 9 out of 1 to 10, the Find loop below scans two entries instead of
                ' ten.
                tmpLagerbestandList = (From ArtLe In tmpArtikelList Where tmpIntList.BinarySearch(ArtLe.RecordNr) >= 0).ToList()

                For Each tmpRow As DataRow In tmpAusDB.Tables(0).Rows

                    ' The found Artikel is the same object held in tmpArtikelList, so setting
                    ' Lagerbestand here updates the list that is returned.
                    Dim tmpArtikel As Artikel = tmpLagerbestandList.Find(Function(p) p.RecordNr = DataAccess.CInt(tmpRow("RecordNr")))

                    If Not IsNothing(tmpArtikel) Then
                        tmpArtikel.Lagerbestand = DataAccess.CDbl(tmpRow("Lagermenge"))
                    End If

                Next
            End If

            Return tmpArtikelList

        Catch ex As OperationCanceledException
            Throw

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of Artikel)
        End Try

    End Function
End Class
End Namespace
