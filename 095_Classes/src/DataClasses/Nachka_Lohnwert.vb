' Loads the rows of the Nachka database's Lohnwerte table into Nachka_Lohnwert objects. The shared
' GetLohnwerte builds a SELECT whose column list is partly generated from the two MAX constants,
' lets the caller append a clause with parameters, runs it through the given DataAccess, and hands
' each returned DataRow to the private InitByDataRow. InitByDataRow reads exactly the columns the
' query names, so the query text and the reader must be changed together. The ZeitKommt and
' ZeitGeht getters depend on Taetigkeit2 and ImpoZeitApp, which InitByDataRow also fills.
Imports System.Data.SqlClient
Imports Common.VB.Classes
Imports Common.UI.Wpf.Windows
Imports Common.UI.Wpf.Windows.Data
Imports Common.UI.Wpf.Controls
Imports Common.UI.Wpf.Controls.ColumnAggregate
Namespace DataClasses
    ''' <summary>
    ''' Objects are created by GetLohnwerte, or by callers that set the properties themselves; the
    ''' two list properties start empty and are filled only by InitByDataRow.
    ''' </summary>
    Public Class Nachka_Lohnwert

        ''' <summary>
        ''' These two counts drive both the generated column names in GetLohnwerte and the reading
        ''' loops in InitByDataRow. Raising one to 12 would make the query request LohnartRecNr_11
        ''' and _12 or Stunden_11 and _12, so the table must have those columns.
        ''' </summary>
        Public Const MAX_LOHNARTEN_PRO_LOHNWERT As Integer = 10
        Public Const MAX_STUNDEN_PRO_LOHNWERT As Integer = 10

        ''' <summary>
        ''' Passed to DBSelectDS and GetFullTableName so DataAccess can resolve the database and
        ''' table this class reads from.
        ''' </summary>
        Public Const DBNAME As String = "Nachka"
        Public Const TABLENAME As String = "Lohnwerte"

#Region "Properties"

        Private _RecordNr As Integer
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                _RecordNr = value
            End Set
        End Property

        Private _Datum As Date
        Public Property Datum As Date
            Get
                Return _Datum
            End Get
            Set(value As Date)
                _Datum = value
            End Set
        End Property

        Private _PrjNr As String
        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                _PrjNr = value
            End Set
        End Property

        Private _MitarbeiterRecNr As Integer
        Public Property MitarbeiterRecNr As Integer
            Get
                Return _MitarbeiterRecNr
            End Get
            Set(value As Integer)
                _MitarbeiterRecNr = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only reference: callers can still change the contents, but not replace the list.
        ''' After InitByDataRow it holds exactly MAX_LOHNARTEN_PRO_LOHNWERT entries, and index 0
        ''' holds column LohnartRecNr_1.
        ''' </summary>
        Private _LohnartRecNrListe As New List(Of Integer)
        Public ReadOnly Property LohnartRecNrListe As List(Of Integer)
            Get
                Return _LohnartRecNrListe
            End Get
        End Property

        ''' <summary>
        ''' Same layout as the LohnartRecNr list: after loading it holds MAX_STUNDEN_PRO_LOHNWERT
        ''' values, and index i comes from column Stunden_(i+1).
        ''' </summary>
        Private _StundenListe As New List(Of Double)
        Public ReadOnly Property StundenListe As List(Of Double)
            Get
                Return _StundenListe
            End Get
        End Property

        Private _Reparatur As Boolean
        Public Property Reparatur As Boolean
            Get
                Return _Reparatur
            End Get
            Set(value As Boolean)
                _Reparatur = value
            End Set
        End Property

        Private _ZeitKommt As Date
        Public Property ZeitKommt As Date
            Get
                ' When Taetigkeit2 trims to "+" and ImpoZeitApp is True, the getter reports
                ' 1900-01-01 instead of the stored time. The field itself is kept, so clearing
                ' ImpoZeitApp later makes the stored value visible again.
                If Me.Taetigkeit2.Trim = "+" And Me.ImpoZeitApp Then
                    Return New Date(1900, 1, 1)
                Else
                    Return _ZeitKommt
                End If
            End Get
            Set(value As Date)
                _ZeitKommt = value
            End Set
        End Property

        Private _ZeitGeht As Date
        Public Property ZeitGeht As Date
            Get
                ' Same masking rule as ZeitKommt, with the same 1900-01-01 value; both times are
                ' masked or both are shown.
                If Me.Taetigkeit2.Trim = "+" And Me.ImpoZeitApp Then
                    Return New Date(1900, 1, 1)
                Else
                    Return _ZeitGeht
                End If
            End Get
            Set(value As Date)
                _ZeitGeht = value
            End Set
        End Property

        Private _Taetigkeit As String
        Public Property Taetigkeit As String
            Get
                Return _Taetigkeit
            End Get
            Set(value As String)
                _Taetigkeit = value
            End Set
        End Property

        Private _Taetigkeit2 As String
        Public Property Taetigkeit2 As String
            Get
                Return _Taetigkeit2
            End Get
            Set(value As String)
                _Taetigkeit2 = value
            End Set
        End Property

        Private _ImpoZeitApp As Boolean
        Public Property ImpoZeitApp As Boolean
            Get
                Return _ImpoZeitApp
            End Get
            Set(value As Boolean)
                _ImpoZeitApp = value
            End Set
        End Property

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Returns one Nachka_Lohnwert per row of the query result, in the order the database
        ''' returns them, or an empty list when no row matches. pstrAdditionalSQL is appended after
        ''' the FROM clause, so it can hold WHERE or ORDER BY text that refers to the table alias,
        ''' with its parameters given in pdicParams.
        ''' </summary>
        Public Shared Function GetLohnwerte(ByVal pDA As DataAccess, Optional ByVal pstrAdditionalSQL As String = "", Optional ByVal pdicParams As Dictionary(Of String, Object) = Nothing, Optional ByVal pstrTblAlias As String = "") As List(Of Nachka_Lohnwert)

            Dim lstLohnwerte As New List(Of Nachka_Lohnwert)
            Dim lstAllLohnwerte As New List(Of Nachka_Lohnwert)
            Dim ds As DataSet
            Dim strSQL As String
            Dim i As Integer

            '*** Tabellenalias setzten, falls nicht angegeben
            If String.IsNullOrEmpty(pstrTblAlias) Then
                ' The default alias is needed because every base column is prefixed with it and
                ' the FROM clause declares it; a caller's additional SQL must use the same alias.
                pstrTblAlias = "TblLW"
            End If

            '*** SQL-String zusammenbauen '##########################################################################################
            strSQL = "select " & pstrTblAlias & ".RecordNr, " _
                   & pstrTblAlias & ".Datum, " _
                   & pstrTblAlias & ".PrjNr, " _
                   & pstrTblAlias & ".MitarbeiterRecNr, " _
                   & pstrTblAlias & ".Reparatur, " _
                   & pstrTblAlias & ".ZeitKommt, " _
                   & pstrTblAlias & ".ZeitGeht,"
            strSQL = strSQL & " " & pstrTblAlias & ".Taetigkeit, " _
                  & pstrTblAlias & ".Taetigkeit2, " _
                  & pstrTblAlias & ".ImpoZeitApp"

            '*** Loop über die LohnArten der Lohnwerte
            For i = 0 To Nachka_Lohnwert.MAX_LOHNARTEN_PRO_LOHNWERT - 1
                ' The generated columns carry no alias prefix. With the constant at 10, this
                ' appends ", LohnartRecNr_1" through ", LohnartRecNr_10".
                strSQL = strSQL & ", LohnartRecNr_" & (i + 1).ToString
            Next

            '*** Loop über die Stunden der Lohnwerte
            For i = 0 To Nachka_Lohnwert.MAX_STUNDEN_PRO_LOHNWERT - 1
                ' Appends ", Stunden_1" through ", Stunden_10" for a count of 10, matching the
                ' names InitByDataRow looks up.
                strSQL = strSQL & ", Stunden_" & (i + 1).ToString
            Next

            ' GetFullTableName supplies the qualified table name, and the alias is attached here
            ' so the prefixed column names resolve.
            strSQL = strSQL _
                   & " from " & pDA.GetFullTableName(DBNAME, TABLENAME) & " As " & pstrTblAlias
            '##########################################################################################

            '*** Evtl AddSQL hinzufügen
            If Not String.IsNullOrEmpty(pstrAdditionalSQL) Then
                ' A space is added before the extra text so it does not run into the alias.
                strSQL = strSQL & " " & pstrAdditionalSQL
            End If

            '*** Daten lesen
            ds = pDA.DBSelectDS(DBNAME, strSQL, pdicParams)

            '*** Die Daten in Lohnwerte umwandeln
            For Each Row As DataRow In ds.Tables(0).Rows
                ' A new object is created for every row, so the returned items never share their
                ' list instances.
                Dim lohnwert As New Nachka_Lohnwert
                lohnwert.InitByDataRow(Row)
                lstAllLohnwerte.Add(lohnwert)
            Next

            '*** Rückgabe
            lstLohnwerte = lstAllLohnwerte

            Return lstLohnwerte

        End Function


        ''' <summary>
        ''' Fills this object from one row produced by the GetLohnwerte query; a column missing from
        ''' the row makes the Item lookup fail.
        ''' </summary>
        Private Sub InitByDataRow(pRow As DataRow)

            Dim i As Integer

            '*** Lohnarten-Liste ermitteln
            Me._LohnartRecNrListe.Clear()
            ' Clearing first keeps the list at exactly the configured count, even if this object
            ' was filled before.
            For i = 0 To Nachka_Lohnwert.MAX_LOHNARTEN_PRO_LOHNWERT - 1
                Me._LohnartRecNrListe.Add(DataAccess.CInt(pRow.Item("LohnartRecNr_" & (i + 1).ToString)))
            Next

            '*** Stunden-Liste ermitteln
            Me._StundenListe.Clear()
            For i = 0 To Nachka_Lohnwert.MAX_STUNDEN_PRO_LOHNWERT - 1
                Me._StundenListe.Add(DataAccess.CDbl(pRow.Item("Stunden_" & (i + 1).ToString)))
            Next

            Me.RecordNr = DataAccess.CInt(pRow.Item("RecordNr"))
            ' The two-argument If falls back to 1900-01-01 when the converter yields Nothing, so
            ' Datum always holds a date.
            Me.Datum = If(DataAccess.CDate(pRow.Item("Datum")), New Date(1900, 1, 1))
            ' Only the project number is trimmed; the Taetigkeit texts are stored as the converter
            ' returns them.
            Me.PrjNr = DataAccess.CStr(pRow.Item("PrjNr")).Trim
            Me.MitarbeiterRecNr = DataAccess.CInt(pRow.Item("MitarbeiterRecNr"))
            Me.Reparatur = DataAccess.CBool(pRow.Item("Reparatur"))
            ' Stored into the backing field; whether the getter shows it depends on Taetigkeit2
            ' and ImpoZeitApp, assigned below.
            Me.ZeitKommt = If(DataAccess.CDate(pRow.Item("ZeitKommt")), New Date(1900, 1, 1))
            Me.ZeitGeht = If(DataAccess.CDate(pRow.Item("ZeitGeht")), New Date(1900, 1, 1))
            Me.Taetigkeit = DataAccess.CStr(pRow.Item("Taetigkeit"))
            Me.Taetigkeit2 = DataAccess.CStr(pRow.Item("Taetigkeit2"))
            Me.ImpoZeitApp = DataAccess.CBool(pRow.Item("ImpoZeitApp"))

        End Sub

#End Region ' Methods

    End Class

End Namespace
