' Loads the rows of the Nachka database's Materialwerte table into Nachka_Materialwert objects.
' The shared GetMaterialwerte builds a fixed SELECT over the table under an alias, appends an
' optional caller clause, runs it with the given parameters through DataAccess, and turns each
' DataRow into an object through the private InitByDataRow. Every column that InitByDataRow reads
' must appear in the SELECT list, so a new field has to be added in both places. The properties
' are plain stored values with no change notification or validation.
Imports System.Data.SqlClient
Imports Common.VB.Classes
Imports Common.UI.Wpf.Windows
Imports Common.UI.Wpf.Windows.Data
Imports Common.UI.Wpf.Controls
Imports Common.UI.Wpf.Controls.ColumnAggregate
Namespace DataClasses
    ''' <summary>
    ''' Instances hold one row each. Apart from GetMaterialwerte, nothing here writes the
    ''' properties, so objects built with New keep the type defaults until set.
    ''' </summary>
    Public Class Nachka_Materialwert

        ''' <summary>
        ''' Both names go to DataAccess: DBNAME chooses the database for the query and, with
        ''' TABLENAME, forms the qualified table name in the FROM clause.
        ''' </summary>
        Public Const DBNAME As String = "Nachka"
        Public Const TABLENAME As String = "Materialwerte"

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

        ''' <summary>
        ''' Never left at the Date default after loading, because InitByDataRow substitutes
        ''' 1900-01-01 when the column yields Nothing.
        ''' </summary>
        Private _Datum As Date
        Public Property Datum As Date
            Get
                Return _Datum
            End Get
            Set(value As Date)
                _Datum = value
            End Set
        End Property

        ''' <summary>
        ''' Trimmed on load, so values padded in the database compare equal to unpadded project
        ''' numbers in code.
        ''' </summary>
        Private _PrjNr As String
        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                _PrjNr = value
            End Set
        End Property

        Private _Nr As String
        Public Property Nr As String
            Get
                Return _Nr
            End Get
            Set(value As String)
                _Nr = value
            End Set
        End Property

        Private _PosArt As String
        Public Property PosArt As String
            Get
                Return _PosArt
            End Get
            Set(value As String)
                _PosArt = value
            End Set
        End Property

        Private _Langtext As String
        Public Property Langtext As String
            Get
                Return _Langtext
            End Get
            Set(value As String)
                _Langtext = value
            End Set
        End Property

        ''' <summary>
        ''' Filled through DataAccess.CDbl from the column of the same name, like the other Double
        ''' properties here.
        ''' </summary>
        Private _VK As Double
        Public Property VK As Double
            Get
                Return _VK
            End Get
            Set(value As Double)
                _VK = value
            End Set
        End Property

        Private _Rabatt As Double
        Public Property Rabatt As Double
            Get
                Return _Rabatt
            End Get
            Set(value As Double)
                _Rabatt = value
            End Set
        End Property

        Private _EK As Double
        Public Property EK As Double
            Get
                Return _EK
            End Get
            Set(value As Double)
                _EK = value
            End Set
        End Property

        Private _Menge As Double
        Public Property Menge As Double
            Get
                Return _Menge
            End Get
            Set(value As Double)
                _Menge = value
            End Set
        End Property

        Private _MengenEinheit As String
        Public Property MengenEinheit As String
            Get
                Return _MengenEinheit
            End Get
            Set(value As String)
                _MengenEinheit = value
            End Set
        End Property

        Private _Summe As Double
        Public Property Summe As Double
            Get
                Return _Summe
            End Get
            Set(value As Double)
                _Summe = value
            End Set
        End Property

        Private _ImpoFIBU As Boolean
        Public Property ImpoFIBU As Boolean
            Get
                Return _ImpoFIBU
            End Get
            Set(value As Boolean)
                _ImpoFIBU = value
            End Set
        End Property

        Private _Titel As String
        Public Property Titel As String
            Get
                Return _Titel
            End Get
            Set(value As String)
                _Titel = value
            End Set
        End Property

        Private _PosNr As String
        Public Property PosNr As String
            Get
                Return _PosNr
            End Get
            Set(value As String)
                _PosNr = value
            End Set
        End Property

        Private _PrjRecNr As Integer
        Public Property PrjRecNr As Integer
            Get
                Return _PrjRecNr
            End Get
            Set(value As Integer)
                _PrjRecNr = value
            End Set
        End Property

        ''' <summary>
        ''' Kept as the text the converter returns; no date parsing is done, so comparisons on it
        ''' are string comparisons.
        ''' </summary>
        Private _ImportDatum As String
        Public Property ImportDatum As String
            Get
                Return _ImportDatum
            End Get
            Set(value As String)
                _ImportDatum = value
            End Set
        End Property

        Private _ImportFirma As Integer
        Public Property ImportFirma As Integer
            Get
                Return _ImportFirma
            End Get
            Set(value As Integer)
                _ImportFirma = value
            End Set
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

        ''' <summary>
        ''' Read through DataAccess.CInt, so the column is converted to a whole number on load.
        ''' </summary>
        Private _Preiseinheit As Integer
        Public Property Preiseinheit As Integer
            Get
                Return _Preiseinheit
            End Get
            Set(value As Integer)
                _Preiseinheit = value
            End Set
        End Property

        Private _Rapport As Boolean
        Public Property Rapport As Boolean
            Get
                Return _Rapport
            End Get
            Set(value As Boolean)
                _Rapport = value
            End Set
        End Property

#End Region ' Properties

#Region "Methods"

        ''' <summary>
        ''' Returns a list with one Nachka_Materialwert per result row, in the order the database
        ''' returns them, or an empty list when nothing matches. The optional SQL fragment is
        ''' appended after the FROM clause and may use the table alias together with parameters
        ''' passed in pdicParams.
        ''' </summary>
        Public Shared Function GetMaterialwerte(ByVal pDA As DataAccess, Optional ByVal pstrAdditionalSQL As String = "", Optional ByVal pdicParams As Dictionary(Of String, Object) = Nothing, Optional ByVal pstrTblAlias As String = "") As List(Of Nachka_Materialwert)

            Dim lstMaterialwerte As New List(Of Nachka_Materialwert)
            Dim lstAllMaterialwerte As New List(Of Nachka_Materialwert)
            Dim ds As DataSet
            Dim strSQL As String

            '*** Tabellenalias setzten, falls nicht angegeben
            If String.IsNullOrEmpty(pstrTblAlias) Then
                ' Every selected column is prefixed with this alias, and the FROM clause declares
                ' it, so caller SQL that filters on columns should use the same alias; the default
                ' is "TblMW".
                pstrTblAlias = "TblMW"
            End If

            '*** SQL-String zusammenbauen '##########################################################################################
            strSQL = "select " & pstrTblAlias & ".RecordNr, " _
                   & pstrTblAlias & ".Datum, " _
                   & pstrTblAlias & ".PrjNr, " _
                   & pstrTblAlias & ".Nr, " _
                   & pstrTblAlias & ".Reparatur, " _
                   & pstrTblAlias & ".PosArt, " _
                   & pstrTblAlias & ".Langtext, " _
                   & pstrTblAlias & ".Reparatur, " _
                   & pstrTblAlias & ".PosArt, " _
                   & pstrTblAlias & ".Langtext, " _
                   & pstrTblAlias & ".VK, " _
                   & pstrTblAlias & ".Rabatt, " _
                   & pstrTblAlias & ".EK, " _
                   & pstrTblAlias & ".Menge, " _
                   & pstrTblAlias & ".MengenEinheit, " _
                   & pstrTblAlias & ".Summe, " _
                   & pstrTblAlias & ".ImpoFibu, " _
                   & pstrTblAlias & ".Titel, " _
                   & pstrTblAlias & ".PosNr, " _
                   & pstrTblAlias & ".PrjRecNr, " _
                   & pstrTblAlias & ".ImportDatum, " _
                   & pstrTblAlias & ".ImportFirma, " _
                   & pstrTblAlias & ".Reparatur, " _
                   & pstrTblAlias & ".Preiseinheit, " _
                   & pstrTblAlias & ".Rapport"
            ' GetFullTableName supplies the qualified table name, and the alias is attached to it
            ' so the prefixed column names in the select list resolve.
            strSQL = strSQL _
                   & " from " & pDA.GetFullTableName(DBNAME, TABLENAME) & " As " & pstrTblAlias
            '##########################################################################################

            '*** Evtl AddSQL hinzufügen
            If Not String.IsNullOrEmpty(pstrAdditionalSQL) Then
                ' The separating space keeps the caller's clause from running into the alias; with
                ' an empty or Nothing fragment the query ends after the FROM clause.
                strSQL = strSQL & " " & pstrAdditionalSQL
            End If

            '*** Daten lesen
            ds = pDA.DBSelectDS(DBNAME, strSQL, pdicParams)

            '*** Die Daten in Materialwerte umwandeln
            For Each Row As DataRow In ds.Tables(0).Rows
                ' A fresh object per row, so the returned items are independent of one another.
                Dim materialwert As New Nachka_Materialwert
                materialwert.InitByDataRow(Row)
                lstAllMaterialwerte.Add(materialwert)
            Next

            '*** Rückgabe
            lstMaterialwerte = lstAllMaterialwerte

            ' The list is built fully before it is returned; no paging or limit is applied here
            ' beyond what the caller's SQL adds.
            Return lstMaterialwerte

        End Function

        ''' <summary>
        ''' Copies one result row into this object by column name; each read goes through a
        ''' DataAccess converter, and a row lacking one of these columns makes the Item lookup fail.
        ''' </summary>
        Private Sub InitByDataRow(pRow As DataRow)

            Me.RecordNr = DataAccess.CInt(pRow.Item("RecordNr"))
            ' The two-argument If uses 1900-01-01 when the converted value is Nothing, so Datum
            ' always holds a real date.
            Me.Datum = If(DataAccess.CDate(pRow.Item("Datum")), New Date(1900, 1, 1))
            ' Only the project number is trimmed; the other text fields such as Nr and Langtext
            ' are stored unchanged.
            Me.PrjNr = DataAccess.CStr(pRow.Item("PrjNr")).Trim
            Me.Nr = DataAccess.CStr(pRow.Item("Nr"))
            Me.Reparatur = DataAccess.CBool(pRow.Item("Reparatur"))
            Me.PosArt = DataAccess.CStr(pRow.Item("PosArt"))
            Me.Langtext = DataAccess.CStr(pRow.Item("Langtext"))
            ' Numeric price and quantity columns all go through CDbl, so they arrive as Double
            ' whatever numeric type the table uses.
            Me.VK = DataAccess.CDbl(pRow.Item("VK"))
            Me.Rabatt = DataAccess.CDbl(pRow.Item("Rabatt"))
            Me.EK = DataAccess.CDbl(pRow.Item("EK"))
            Me.Menge = DataAccess.CDbl(pRow.Item("Menge"))
            Me.MengenEinheit = DataAccess.CStr(pRow.Item("MengenEinheit"))
            Me.Summe = DataAccess.CDbl(pRow.Item("Summe"))
            ' The property name differs in letter case from the "ImpoFibu" column in the select
            ' list; DataRow lookup by name finds a column differing only in case when no exact
            ' match exists.
            Me.ImpoFIBU = DataAccess.CBool(pRow.Item("ImpoFIBU"))
            Me.Titel = DataAccess.CStr(pRow.Item("Titel"))
            Me.PosNr = DataAccess.CStr(pRow.Item("PosNr"))
            Me.PrjRecNr = DataAccess.CInt(pRow.Item("PrjRecNr"))
            ' Stored as text, as returned by CStr, not as a Date.
            Me.ImportDatum = DataAccess.CStr(pRow.Item("ImportDatum"))
            Me.ImportFirma = DataAccess.CInt(pRow.Item("ImportFirma"))
            ' Converted with CInt, so the property holds a whole number.
            Me.Preiseinheit = DataAccess.CInt(pRow.Item("Preiseinheit"))
            Me.Rapport = DataAccess.CBool(pRow.Item("Rapport"))

        End Sub

#End Region ' Methods

    End Class

End Namespace
