' Describes one list column as a change-notifying object: its field name, header, format string,
' alignment, width limits, sort state and flags for visibility, read-only, sorting and filtering.
' Every setter compares the incoming value with the stored one. It calls OnPropertyChanged with
' the matching name constant only when they differ, so bound listeners see one notification per
' real change. String properties turn Nothing into "", so their getters never return Nothing.
Imports System.ComponentModel
Imports System.Windows
Imports Common.Classes
Imports Common.Classes.ViewStateManager
Imports Common.Interfaces
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Namespace Common.UserControls.FindListUserControl
''' <summary>
''' Only the PropertyChanged plumbing comes from PropertyChangedBase. All state lives in the private
''' backing fields below, and each one is reached only through its property.
''' </summary>
Public Class FieldInfo
    Inherits PropertyChangedBase

#Region "Constants"

    ''' <summary>
    ''' These names are passed to OnPropertyChanged and must match the property names exactly. If a
    ''' property is renamed without its constant, listeners filtering on the name will miss the
    ''' change.
    ''' </summary>
    Public Const DataFormatStringPropertyName As String = "DataFormatString"
    Public Const FieldNamePropertyName As String = "FieldName"
    Public Const HeaderPropertyName As String = "Header"
    Public Const IsFilterablePropertyName As String = "IsFilterable"
    Public Const IsFilterActivePropertyName As String = "IsFilterActive"
    Public Const IsReadOnlyPropertyName As String = "IsReadOnly"
    Public Const IsSortablePropertyName As String = "IsSortable"
    Public Const IsVisiblePropertyName As String = "IsVisible"
    Public Const MaxWidthPropertyName As String = "MaxWidth"
    Public Const SortDirectionPropertyName As String = "SortDirection"
    Public Const SortOrderPropertyName As String = "SortOrder"
    Public Const TextAlignmentPropertyName As String = "TextAlignment"
    Public Const WidthPropertyName As String = "Width"

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The field starts as "" and the setter maps Nothing to "", so DataFormatString always holds a
    ''' non-Nothing string.
    ''' </summary>
    Private _DataFormatString As String = ""
    Public Property DataFormatString As String
        Get
            Return _DataFormatString
        End Get
        Set(value As String)
            ' Nothing is normalized before the comparison. Assigning Nothing while the value is
            ' already "" therefore raises no notification.
            If IsNothing(value) Then
                value = ""
            End If
            ' String.Equals is ordinal and case-sensitive, so going from "abc" to "ABC" counts as
            ' a change and notifies.
            If String.Equals(value, _DataFormatString) Then
                Exit Property
            Else
                _DataFormatString = value
                OnPropertyChanged(DataFormatStringPropertyName)
            End If
        End Set
    End Property

    Private _FieldName As String = ""
    Public Property FieldName As String
        Get
            Return _FieldName
        End Get
        Set(value As String)
            ' Same normalization as DataFormatString: FieldName is never Nothing, and Nothing over
            ' "" is not a change.
            If IsNothing(value) Then
                value = ""
            End If
            If String.Equals(value, _FieldName) Then
                Exit Property
            Else
                _FieldName = value
                OnPropertyChanged(FieldNamePropertyName)
            End If
        End Set
    End Property

    Private _Header As String = ""
    Public Property Header As String
        Get
            Return _Header
        End Get
        Set(value As String)
            ' Same normalization for Header: Nothing becomes "" before it is compared.
            If IsNothing(value) Then
                value = ""
            End If
            If String.Equals(value, _Header) Then
                Exit Property
            Else
                _Header = value
                OnPropertyChanged(HeaderPropertyName)
            End If
        End Set
    End Property

    Private _IsFilterable As Boolean = False
    Public Property IsFilterable As Boolean
        Get
            Return _IsFilterable
        End Get
        Set(value As Boolean)
            If value = _IsFilterable Then
                Exit Property
            Else
                _IsFilterable = value
                OnPropertyChanged(IsFilterablePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' IsFilterActive is the only flag here that starts as True; all other Boolean properties start
    ''' as False.
    ''' </summary>
    Private _IsFilterActive As Boolean = True
    Public Property IsFilterActive As Boolean
        Get
            Return _IsFilterActive
        End Get
        Set(value As Boolean)
            If value = _IsFilterActive Then
                Exit Property
            Else
                _IsFilterActive = value
                OnPropertyChanged(IsFilterActivePropertyName)
            End If
        End Set
    End Property

    Private _IsReadOnly As Boolean = False
    Public Property IsReadOnly As Boolean
        Get
            Return _IsReadOnly
        End Get
        Set(value As Boolean)
            If value = _IsReadOnly Then
                Exit Property
            Else
                _IsReadOnly = value
                OnPropertyChanged(IsReadOnlyPropertyName)
            End If
        End Set
    End Property

    Private _IsSortable As Boolean = False
    Public Property IsSortable As Boolean
        Get
            Return _IsSortable
        End Get
        Set(value As Boolean)
            If value = _IsSortable Then
                Exit Property
            Else
                _IsSortable = value
                OnPropertyChanged(IsSortablePropertyName)
            End If
        End Set
    End Property

    Private _IsVisible As Boolean = False
    Public Property IsVisible As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            If value = _IsVisible Then
                Exit Property
            Else
                _IsVisible = value
                OnPropertyChanged(IsVisiblePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Positive infinity means no upper width limit by default. Because NaN never equals itself,
    ''' assigning Double.NaN raises PropertyChanged every time.
    ''' </summary>
    Private _MaxWidth As Double = Double.PositiveInfinity
    Public Property MaxWidth As Double
        Get
            Return _MaxWidth
        End Get
        Set(value As Double)
            If value = _MaxWidth Then
                Exit Property
            Else
                _MaxWidth = value
                OnPropertyChanged(MaxWidthPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing. Nullable.Equals treats Nothing and Nothing as equal and Nothing versus a
    ''' value as different. Clearing a set direction therefore notifies once, and clearing it again
    ''' does not.
    ''' </summary>
    Private _SortDirection As ListSortDirection? = Nothing
    Public Property SortDirection As ListSortDirection?
        Get
            Return _SortDirection
        End Get
        Set(value As ListSortDirection?)
            If Nullable.Equals(value, _SortDirection) Then
                Exit Property
            Else
                _SortDirection = value
                OnPropertyChanged(SortDirectionPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts at -1, and the setter accepts any integer without a range check.
    ''' </summary>
    Private _SortOrder As Integer = -1
    Public Property SortOrder As Integer
        Get
            Return _SortOrder
        End Get
        Set(value As Integer)
            If value = _SortOrder Then
                Exit Property
            Else
                _SortOrder = value
                OnPropertyChanged(SortOrderPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Alignment starts as Left.
    ''' </summary>
    Private _TextAlignment As TextAlignment = TextAlignment.Left
    Public Property TextAlignment As TextAlignment
        Get
            Return _TextAlignment
        End Get
        Set(value As TextAlignment)
            If value = _TextAlignment Then
                Exit Property
            Else
                _TextAlignment = value
                OnPropertyChanged(TextAlignmentPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Without an initializer, the field starts as the type's default value. Whether a new value
    ''' counts as a change depends entirely on GridViewLength's equality operator used in the
    ''' setter.
    ''' </summary>
    Private _Width As GridViewLength
    Public Property Width As GridViewLength
        Get
            Return _Width
        End Get
        Set(value As GridViewLength)
            If value = _Width Then
                Exit Property
            Else
                _Width = value
                OnPropertyChanged(WidthPropertyName)
            End If
        End Set
    End Property

#End Region

End Class

End Namespace
