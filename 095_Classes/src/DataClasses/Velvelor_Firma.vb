' Loads all rows of the Firma table in the Velvelor database into a list of objects. Each object
' holds a record number and a company name. GetFirmen runs the query through the data access
' object it is given, and InitByDataRow fills one instance per result row.
Namespace DataClasses

Public Class Velvelor_Firma

#Region "Consts"

    Public Const DBNAME = "Velvelor"
    Public Const TABLENAME = "Firma"

#End Region

#Region "Members"

    Private _RecordNr As Integer
    Private _Firmenname As String

#End Region

#Region "Properties"

    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            _RecordNr = value
        End Set
    End Property
    Public Property Firmenname As String
        Get
            Return _Firmenname
        End Get
        Set(value As String)
            _Firmenname = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Sub New()

    End Sub

#End Region

    Public Shared Function GetFirmen(pDA As Common.VB.Classes.DataAccess) As List(Of Velvelor_Firma)
        Dim lisRet As New List(Of Velvelor_Firma)
        Dim lisTmp As New List(Of Velvelor_Firma)

        ' The full table name comes from the data access object. The query has no filter and no
        ' ORDER BY, so the list keeps whatever row order the database returns.
        Dim strSQL As String = "select RecordNr, Firmenname from " & pDA.GetFullTableName(DBNAME, TABLENAME)
        Dim ds As DataSet = pDA.DBSelectDS(DBNAME, strSQL, Nothing)

        ' Only the first table of the result set is read. An empty result gives an empty list, not
        ' Nothing.
        For Each r As DataRow In ds.Tables(0).Rows
            Dim wf As New Velvelor_Firma
            wf.InitByDataRow(r)
            lisTmp.Add(wf)
        Next

        lisRet = lisTmp
        Return lisRet
    End Function


    ''' <summary>
    ''' Instanz mit Werten eines DataRow initialisieren
    ''' </summary>
    ''' <param name="pRow"></param>
    Private Sub InitByDataRow(pRow As DataRow)
        ' The column names must match the aliases in the SELECT of GetFirmen, or the row indexer
        ' throws.
        RecordNr = Common.VB.Classes.DataAccess.[CInt](pRow("RecordNr"))
        Firmenname = Common.VB.Classes.DataAccess.[CStr](pRow("Firmenname"))
    End Sub

End Class

End Namespace
