' Reads the positions of one order from the Positionen table of the Bestell database and turns
' each row into a BestellPosition. GetListByBestellNr resolves the table name through the injected
' DataAccess, binds the order number as a parameter and hands CreateEntityFromDataReader to
' DBSelect as the row mapper. Exceptions raised while querying are caught and returned as message
' text instead of being thrown.
Option Strict On
Option Explicit On

Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' The positions of an order (table "Bestell" / "Positionen"), read as BestellLieferantRepository reads the
    ''' supplier rows of a position.
    ''' </summary>
    Public Class BestellPositionRepository

        Private ReadOnly _DA As DataAccess

        Public Shared ReadOnly Property DBName As String = "Bestell"
        Public Shared ReadOnly Property TableName As String = "Positionen"

        Public Sub New(ByVal pDA As DataAccess)
            _DA = pDA
        End Sub

        ''' <summary>
        ''' DBSelect uses this as its row mapper. It reads columns by name, so every column read
        ''' here must also appear in the select list of GetListByBestellNr.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As BestellPosition
            Dim tmpItem As New BestellPosition
            With tmpItem
                .RecordNr = DataAccess.CInt(pDataReader("RecordNr"))
                .BestellNr = DataAccess.CStr(pDataReader("BestellNr"))
                .PosNr = DataAccess.CInt(pDataReader("PosNr"))
                .PosArt = DataAccess.CStr(pDataReader("PosArt"))
                .Nr = DataAccess.CStr(pDataReader("Nr"))
                .Kurztext = DataAccess.CStr(pDataReader("Kurztext"))
                .Langtext = DataAccess.CStr(pDataReader("Langtext"))
                .Menge = DataAccess.CDbl(pDataReader("Menge"))
                .Einheit = DataAccess.CStr(pDataReader("Einheit"))
                .Preiseinheit = DataAccess.CInt(pDataReader("Preiseinheit"))
                .LieferDatum = DataAccess.CDate(pDataReader("LieferDatum"))
            End With
            Return tmpItem
        End Function

        ''' <summary>
        ''' The positions of one order by position number; an empty list and the message on error.
        ''' </summary>
        Public Function GetListByBestellNr(ByVal pstrBestellNr As String, ByRef prefstrErrMsg As String) As List(Of BestellPosition)
            Dim result As New List(Of BestellPosition)
            ' Cleared first, so an empty message after the call means the query succeeded.
            prefstrErrMsg = ""
            Try
                Dim tmpSQL As String = "select [RecordNr], [BestellNr], [PosNr], [PosArt], [Nr], [Kurztext], [Langtext], [Menge], [Einheit], [Preiseinheit], [LieferDatum] from " &
                    _DA.GetTableName(DBName, TableName) & " where [BestellNr] = @BestellNr order by [PosNr]"
                Dim params As New Dictionary(Of String, Object)
                params.Add("BestellNr", pstrBestellNr)
                ' OfType keeps only BestellPosition elements and drops any Nothing among them.
                ' ToList then replaces the empty list created above.
                result = _DA.DBSelect(DBName, tmpSQL, params, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of BestellPosition)().ToList
            Catch ex As Exception
                ' When DBSelect throws, result has not been reassigned and is still the empty list
                ' from the start, so callers never get partial rows.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return result
        End Function

    End Class
End Namespace
