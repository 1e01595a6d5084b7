' Exposes an IDataGrid to COM by wrapping another IDataGrid and forwarding each property and
' method to it. The wrapped grid arrives through the Friend constructor and is kept in the
' read-only MyDataGrid, which all members read. FocusedCell is the only member that translates
' data: the public property copies between this class's CellCoord and the contract's CellCoord,
' while the interface's FocusedCell is implemented privately and passes the contract type straight
' through.
Imports Calvario.Velvelor.UI.Views.Contract

''' <summary>
''' ComClass uses the three GUID constants below as the class, interface and events identifiers, so
''' changing them gives the class a new COM identity.
''' </summary>
<ComClass(DataGrid.ClassId, DataGrid.InterfaceId, DataGrid.EventsId)>
Public Class DataGrid
    Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid

#Region "Fields"

    Public Const ClassId As String = "3446ff94-3788-4d10-9c48-c1fbc36143dc"
    Public Const InterfaceId As String = "64c09259-ec26-41c1-9f5a-91cd10e21c55"
    Public Const EventsId As String = "0ba10df9-98dd-4e8d-8a69-54b16e1f79e3"

    ''' <summary>
    ''' Read-only and auto-implemented, so it can be set only through its backing field _MyDataGrid,
    ''' as the Friend constructor does.
    ''' </summary>
    Private ReadOnly Property MyDataGrid As Calvario.Velvelor.UI.Views.Contract.IDataGrid

#End Region

#Region "Constructor"

    ''' <summary>
    ''' COM creation needs this public parameterless constructor, but it leaves MyDataGrid at
    ''' Nothing, so forwarding members work only on instances built through the Friend constructor.
    ''' </summary>
    Public Sub New()

    End Sub

    Friend Sub New(dataGrid As Calvario.Velvelor.UI.Views.Contract.IDataGrid)
        _MyDataGrid = dataGrid
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property CtlName As String Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.CtlName
        Get
            Return Me.MyDataGrid.CtlName
        End Get
    End Property

    Public Property EventsEnabled As Boolean Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.EventsEnabled
        Get
            Return Me.MyDataGrid.EventsEnabled
        End Get
        Set
            Me.MyDataGrid.EventsEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Not marked Implements, so COM callers get this project's CellCoord. Nothing maps to Nothing
    ''' both ways; otherwise a new object with the same row and column is built, e.g. wrapped (3, 1)
    ''' returns a new CellCoord(3, 1), so changing it does not move the focus.
    ''' </summary>
    Public Property FocusedCell As CellCoord
        Get
            Dim cellCoord As Calvario.Velvelor.UI.Views.Contract.DataClasses.CellCoord = Me.MyDataGrid.FocusedCell
            If Not IsNothing(cellCoord) Then
                Return New CellCoord(cellCoord.RowIndex, cellCoord.ColIndex)
            Else
                Return Nothing
            End If
        End Get
        Set
            If IsNothing(value) Then
                Me.MyDataGrid.FocusedCell = Nothing
            Else
                Me.MyDataGrid.FocusedCell = New Calvario.Velvelor.UI.Views.Contract.DataClasses.CellCoord(value.RowIndex, value.ColIndex)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Private, so it is reached only through the IDataGrid interface, where the contract CellCoord
    ''' is passed on unchanged.
    ''' </summary>
    Private Property IDataGrid_FocusedCell As Calvario.Velvelor.UI.Views.Contract.DataClasses.CellCoord Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.FocusedCell
        Get
            Return Me.MyDataGrid.FocusedCell
        End Get
        Set(value As Calvario.Velvelor.UI.Views.Contract.DataClasses.CellCoord)
            Me.MyDataGrid.FocusedCell = value
        End Set
    End Property

    Public ReadOnly Property RowsCount As Integer Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.RowsCount
        Get
            Return Me.MyDataGrid.RowsCount
        End Get
    End Property


    Public Property SelectedRow As Integer Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.SelectedRow
        Get
            Return MyDataGrid.SelectedRow
        End Get
        Set(ByVal value As Integer)
            Me.MyDataGrid.SelectedRow = value
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub AddRow() Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.AddRow
        Me.MyDataGrid.AddRow()
    End Sub

    Public Sub InsertRow(rowIndex As Integer) Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.InsertRow
        Me.MyDataGrid.InsertRow(rowIndex)
    End Sub

    Public Sub DeleteRow(rowIndex As Integer) Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.DeleteRow
        Me.MyDataGrid.DeleteRow(rowIndex)
    End Sub

    Public Sub ClearRows() Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.ClearRows
        Me.MyDataGrid.ClearRows()
    End Sub

    Public Function GetCellValue(rowIndex As Integer, colIndex As Integer) As Object Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.GetCellValue
        Return Me.MyDataGrid.GetCellValue(rowIndex, colIndex)
    End Function

#Disable Warning CA1062 ' Validate arguments of public methods
    Public Sub SetCellValue(rowIndex As Integer, colIndex As Integer, value As Object) Implements Calvario.Velvelor.UI.Views.Contract.IDataGrid.SetCellValue
        Me.MyDataGrid.SetCellValue(rowIndex, colIndex, value)
    End Sub
#Enable Warning CA1062 ' Validate arguments of public methods

#End Region

End Class
