' Maps LieferantenBuchung objects to rows of one table reached through a DataAccess. The Columns
' list drives both the select list and the update set list, and reflection matches each column by
' name to a property, when reading and when writing. Every public method clears its ByRef error
' message, catches any exception into it and then returns an empty list, 0 or nothing. Callers
' must therefore test the message to tell a failure from an empty result.
Imports System.Collections.ObjectModel
Imports Common.VB.Classes

Namespace Classes
    ''' <summary>
    ''' Reads and writes the supplier bookings (table OP_BuchungenLieferanten) of the invoice check. Each column has the
    ''' name of its LieferantenBuchung property; PropertiesFilter limits Update to the named columns.
    ''' </summary>
    Public Class LieferantenBuchungRepository

        Private Const DBName As String = "OP"
        Private Const TableName As String = "BuchungenLieferanten"

        ''' <summary>
        ''' Each name must equal a LieferantenBuchung property, since reading and writing look
        ''' properties up by these names; BuchungsNr, the first of the 34, is the key and is never
        ''' written.
        ''' </summary>
        Private Shared ReadOnly Columns As String() = {
            "BuchungsNr", "LieferantNr", "LieferantName", "LieferantStraße", "LieferantNKZ", "LieferantPLZ", "LieferantOrt",
            "RechnungsNr", "Betrag", "MWST", "Datum", "Fälligkeit", "SkontoZeit", "Skonto", "Buchungsart", "Bank",
            "BuchungsNrBezug", "Datevkonto", "ProjektNr", "Bemerkung", "ZahlungsArt", "DatevSkontoKonto", "MandatID",
            "MandatDatum", "Datevkonto2", "DatevSkontoKonto2", "Dokument", "StatusRechnung", "BenutzerNummer",
            "BearbeitetWer", "BearbeitetWann", "AngelegtWer", "AngelegtWann", "ArchivDMSGUID"}

        Private ReadOnly _DA As DataAccess

        ''' <summary>
        ''' Empty means all 33 non-key columns; names that are not in Columns have no effect, as
        ''' Update filters Columns by this collection.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)

        Public Sub New(pDA As DataAccess)
            _DA = pDA
        End Sub

        Private ReadOnly Property Table As String
            Get
                Return _DA.GetTableName(DBName, TableName)
            End Get
        End Property

        Private Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Object
            Dim buchung As New LieferantenBuchung
            For intCol = 0 To pDataReader.FieldCount - 1
                ' A NULL column is skipped, so its property keeps the default of a new
                ' LieferantenBuchung.
                If pDataReader.IsDBNull(intCol) Then Continue For
                Dim prop = GetType(LieferantenBuchung).GetProperty(pDataReader.GetName(intCol))
                ' For a Nullable property the underlying type is the conversion target, e.g. for a
                ' Decimal? property the value is converted to Decimal and then stored into the
                ' Nullable.
                Dim typ = If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType)
                prop.SetValue(buchung, Convert.ChangeType(pDataReader.GetValue(intCol), typ))
            Next
            Return buchung
        End Function

        ''' <summary>
        ''' The bookings of one kind (Rechnung, Gutschrift) in one state (ungeprüft, geprüft, abgelehnt) assigned to a user.
        ''' </summary>
        Public Function GetListByBuchungsartStatusRechnungBenutzerNummer(pstrBuchungsart As String, pstrStatusRechnung As String, pintBenutzerNummer As Integer,
                                                                         ByRef prefstrErrMsg As String) As List(Of LieferantenBuchung)
            prefstrErrMsg = ""
            Try
                Dim strSQL = "select [" & String.Join("], [", Columns) & "] from " & Table &
                             " where [Buchungsart] = @Buchungsart and [StatusRechnung] = @StatusRechnung and [BenutzerNummer] = @BenutzerNummer order by [BuchungsNr]"
                Dim dicParams As New Dictionary(Of String, Object) From {
                    {"Buchungsart", pstrBuchungsart}, {"StatusRechnung", pstrStatusRechnung}, {"BenutzerNummer", pintBenutzerNummer}}
                ' OfType casts the Object results of the reader callback back to
                ' LieferantenBuchung.
                Return _DA.DBSelect(DBName, strSQL, dicParams, AddressOf CreateEntityFromDataReader).OfType(Of LieferantenBuchung).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of LieferantenBuchung)
            End Try
        End Function

        ''' <summary>
        ''' The balance of an invoice: the sum of all bookings of the supplier under that invoice number, to the cent.
        ''' </summary>
        Public Function GetSaldo(pstrLieferantNr As String, pstrRechnungsNr As String, ByRef prefstrErrMsg As String) As Double
            prefstrErrMsg = ""
            Try
                ' Bookings of 100 and -30.554 sum to 69.446 and are returned as 69.45; when no row
                ' matches, the sum is NULL.
                Dim objSaldo = _DA.DBScalar(DBName, "select round(sum([Betrag]), 2) from " & Table & " where [LieferantNr] = @LieferantNr and [RechnungsNr] = @RechnungsNr",
                                            New Dictionary(Of String, Object) From {{"LieferantNr", pstrLieferantNr}, {"RechnungsNr", pstrRechnungsNr}})
                ' NULL or no value counts as 0, so an invoice without bookings cannot be told from
                ' a settled one.
                Return If(IsDBNull(objSaldo) OrElse objSaldo Is Nothing, 0, CDbl(objSaldo))
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Writes the booking (the columns of PropertiesFilter, else all) to the row of its BuchungsNr.
        ''' </summary>
        Public Sub Update(pBuchung As LieferantenBuchung, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' With PropertiesFilter {Bemerkung, StatusRechnung} the statement becomes update …
                ' set [Bemerkung] = @Bemerkung, [StatusRechnung] = @StatusRechnung where
                ' [BuchungsNr] = @BuchungsNr.
                Dim lisColumns = Columns.Where(Function(c) c <> "BuchungsNr" AndAlso (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(c))).ToList
                Dim dicParams As New Dictionary(Of String, Object)
                For Each strCol In lisColumns.Concat({"BuchungsNr"})
                    ' A Nothing property value becomes DBNull.Value, so the column is set to NULL
                    ' rather than the parameter having no value.
                    dicParams(strCol) = If(GetType(LieferantenBuchung).GetProperty(strCol).GetValue(pBuchung), DBNull.Value)
                Next
                _DA.DBNonQuery(DBName, "update " & Table & " set " & String.Join(", ", lisColumns.Select(Function(c) "[" & c & "] = @" & c)) &
                                       " where [BuchungsNr] = @BuchungsNr", dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class
End Namespace
