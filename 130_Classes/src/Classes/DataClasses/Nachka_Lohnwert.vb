' Reads rows of the Nachka Lohnwerte table into Nachka_Lohnwert objects, each with a date,
' project, employee, times and ten numbered pay-type and hour values. GetLohnwerte builds the
' SELECT from the alias, the two MAX constants and an optional SQL tail, runs it with the given
' parameters and passes each row to InitByDataRow. The ZeitKommt and ZeitGeht getters share one
' rule based on Taetigkeit2 and ImpoZeitApp, so both of those must be set before the times are
' read.
Imports Common.VB.Classes

Namespace Classes.DataClasses

    Public Class Nachka_Lohnwert

        ''' <summary>
        ''' Both limits drive the column loops in InitByDataRow and GetLohnwerte alike, so raising
        ''' one needs matching LohnartRecNr_n or Stunden_n columns in the table.
        ''' </summary>
        Public Const MAX_LOHNARTEN_PRO_LOHNWERT As Integer = 10
        Public Const MAX_STUNDEN_PRO_LOHNWERT As Integer = 10

        Public Const DBNAME As String = "Nachka"
        Public Const TABLENAME As String = "Lohnwerte"

#Region "Properties"

        Public Property RecordNr As Integer
        Public Property Datum As Date
        Public Property PrjNr As String
        Public Property MitarbeiterRecNr As Integer
        ''' <summary>
        ''' Position i of LohnartRecNrListe pairs with position i of StundenListe; both are filled
        ''' from column suffix i + 1.
        ''' </summary>
        Public ReadOnly Property LohnartRecNrListe As New List(Of Integer)
        Public ReadOnly Property StundenListe As New List(Of Double)
        Public Property Reparatur As Boolean
        Public Property ZeitKommt As Date
            Get
                ' _ImpoZeitApp is the implicit backing field of ImpoZeitApp. When the trimmed
                ' Taetigkeit2 is "+" and ImpoZeitApp is True, the getter hides the stored time,
                ' which the setter still keeps unchanged.
                If (Me.Taetigkeit2.Trim = "+" And _ImpoZeitApp) Then
                    Return #1/1/1900# 'Datatype nicht .Zero übergeben, da sonst im RptModule PrepareUserFields aus dem Datatype.Zero ein 31.12.1899, statt 01.01.0001 gemacht wird
                Else
                    Return _ZeitKommt
                End If
            End Get
            Set(value As Date)
                _ZeitKommt = value
            End Set
        End Property
        Private _ZeitKommt As Date
        Public Property ZeitGeht As Date
            Get
                If (Me.Taetigkeit2.Trim = "+" And _ImpoZeitApp) Then
                    Return #1/1/1900# 'Datatype nicht .Zero übergeben, da sonst im RptModule PrepareUserFields aus dem Datatype.Zero ein 31.12.1899, statt 01.01.0001 gemacht wird
                Else
                    Return _ZeitGeht
                End If
            End Get
            Set(value As Date)
                _ZeitGeht = value
            End Set
        End Property
        Private _ZeitGeht As Date
        Public Property Taetigkeit As String
        Public Property Taetigkeit2 As String
        Public Property ImpoZeitApp As Boolean

#End Region

#Region "Functions"

        Private Sub InitByDataRow(ByVal pRow As DataRow)

            ' Clearing first keeps exactly ten entries per list even if a row is loaded again; for
            ' i = 0 the column LohnartRecNr_1 is read.
            Me.LohnartRecNrListe.Clear()
            For i As Integer = 0 To MAX_LOHNARTEN_PRO_LOHNWERT - 1
                Me.LohnartRecNrListe.Add(DataAccess.CInt(pRow("LohnartRecNr_" & (i + 1).ToString)))
            Next

            Me.StundenListe.Clear()
            For i As Integer = 0 To MAX_STUNDEN_PRO_LOHNWERT - 1
                Me.StundenListe.Add(DataAccess.CDbl(pRow("Stunden_" & (i + 1).ToString)))
            Next

            Me.RecordNr = DataAccess.CInt(pRow("RecordNr"))
            ' The two-argument If shows that CDate yields a nullable value here; a database null
            ' becomes the same 1900 fallback that the time getters return.
            Me.Datum = If(DataAccess.CDate(pRow("Datum")), #1/1/1900#)
            Me.PrjNr = DataAccess.CStr(pRow("PrjNr"))
            Me.MitarbeiterRecNr = DataAccess.CInt(pRow("MitarbeiterRecNr"))
            Me.Reparatur = DataAccess.CBool(pRow("Reparatur"))
            Me.ZeitKommt = If(DataAccess.CDate(pRow("ZeitKommt")), #1/1/1900#)
            Me.ZeitGeht = If(DataAccess.CDate(pRow("ZeitGeht")), #1/1/1900#)
            Me.Taetigkeit = DataAccess.CStr(pRow("Taetigkeit"))
            Me.Taetigkeit2 = DataAccess.CStr(pRow("Taetigkeit2"))
            Me.ImpoZeitApp = DataAccess.CBool(pRow("ImpoZeitApp"))

        End Sub

        Public Shared Function GetLohnwerte(ByVal pDA As DataAccess,
                                            Optional pstrAdditionalSQL As String = "",
                                            Optional pdicParams As Dictionary(Of String, Object) = Nothing,
                                            Optional ByVal pstrTblAlias As String = "") As List(Of Nachka_Lohnwert)
            GetLohnwerte = New List(Of Nachka_Lohnwert)

            Dim arrReturn As New List(Of Nachka_Lohnwert)

            ' An empty or missing alias falls back to TblLW, so any alias used in
            ' pstrAdditionalSQL must match the one passed here or this default.
            If String.IsNullOrEmpty(pstrTblAlias) Then pstrTblAlias = "TblLW"

            'Holen aller Tabelleneinträge
            Dim sqlSelect As String

            sqlSelect = ("select " & pstrTblAlias & ".RecordNr, " & pstrTblAlias & ".Datum, " & pstrTblAlias & ".PrjNr, " &
                         pstrTblAlias & ".MitarbeiterRecNr, " & pstrTblAlias & ".Reparatur, " & pstrTblAlias & ".ZeitKommt, " & pstrTblAlias & ".ZeitGeht,")
            sqlSelect &= " " & pstrTblAlias & ".Taetigkeit, " & pstrTblAlias & ".Taetigkeit2, " & pstrTblAlias & ".ImpoZeitApp"
            ' These numbered columns are appended without the alias; with the current constants
            ' this adds LohnartRecNr_1 to LohnartRecNr_10 and then Stunden_1 to Stunden_10.
            For i As Integer = 0 To MAX_LOHNARTEN_PRO_LOHNWERT - 1
                sqlSelect &= ", LohnartRecNr_" & (i + 1).ToString
            Next
            For i As Integer = 0 To MAX_STUNDEN_PRO_LOHNWERT - 1
                sqlSelect &= ", Stunden_" & (i + 1).ToString
            Next
            sqlSelect &= " from " & pDA.GetFullTableName(DBNAME, TABLENAME) & " As " & pstrTblAlias

            ' The extra text follows the aliased table name after a space, so it can carry joins,
            ' a WHERE clause or an ORDER BY whose parameter values come from pdicParams.
            If Not String.IsNullOrEmpty(pstrAdditionalSQL) Then
                sqlSelect &= " " & pstrAdditionalSQL
            End If

            Dim dtblResult As DataSet = pDA.DBSelectDS(DBNAME, sqlSelect, pdicParams)
            For Each dRow As DataRow In dtblResult.Tables(0).Rows
                Dim LW As New Nachka_Lohnwert
                LW.InitByDataRow(dRow)
                arrReturn.Add(LW)
            Next

            Return arrReturn
        End Function

#End Region

    End Class

End Namespace
