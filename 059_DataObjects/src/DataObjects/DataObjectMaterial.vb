' Stores a row's check state, whether its check box may be edited, its collapsed state and a
' project number, each in a plain field-backed property that raises no change notification. It
' implements IDataErrorInfo so WPF bindings can ask it for validation errors, but it never reports
' one: Error returns Nothing and the indexer returns an empty string for every column name.
Imports System.ComponentModel
Imports System.Windows

Namespace DataObjects

    Public Class DataObjectMaterial
        Implements IDataErrorInfo

#Region "Properties"

        Private _isChecked As Boolean
        Property IsChecked As Boolean
            Get
                Return _isChecked
            End Get
            Set(value As Boolean)
                _isChecked = value
            End Set
        End Property

        Private _isCheckBoxEditable As Boolean
        Property IsCheckBoxEditable As Boolean
            Get
                Return _isCheckBoxEditable
            End Get
            Set(value As Boolean)
                _isCheckBoxEditable = value
            End Set
        End Property

        Private _isCollapsed As Boolean
        Property IsCollapsed As Boolean
            Get
                Return _isCollapsed
            End Get
            Set(value As Boolean)
                _isCollapsed = value
            End Set
        End Property

        Private _prjNr As String
        Property PrjNr As String
            Get
                Return _prjNr
            End Get
            Set(value As String)
                _prjNr = value
            End Set
        End Property

#End Region

#Region "Implements IDataErrorInfo"

        ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' WPF reads an empty string as "no error" for that column, so a binding with
        ''' ValidatesOnDataErrors never marks a field of this object as invalid.
        ''' </summary>
        Default ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
            Get

                Return String.Empty
            End Get
        End Property

#End Region

    End Class

End Namespace
