' Describes one displayed field: its field name, header, format string, visibility, filter and
' sort state, text alignment and widths. Each change is reported through PropertyChangedBase.
' Every setter compares the incoming value with the stored one and raises a notification only on a
' real change, so assigning the same value twice is silent. String properties map Nothing to an
' empty string, so their getters never return Nothing.
Imports System.ComponentModel
Imports System.Windows

Namespace Common.VB.UserControls.FindListUserControl
    Public Class FieldInfo
        Inherits Common.VB.Classes.PropertyChangedBase

        ''' <summary>
        ''' These names are public so that listeners can check a notification's PropertyName against
        ''' these constants instead of literal strings. Each must match its property's name exactly.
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

        Private _DataFormatString As String = ""
        Public Property DataFormatString As String
            Get
                Return Me._DataFormatString
            End Get
            Set
                ' Nothing is turned into an empty string before the comparison, so setting Nothing
                ' while the value is already empty raises no notification. String.Equals compares
                ' ordinally and is case-sensitive.
                Dim tmp_value = If(Value, "")
                If Not String.Equals(tmp_value, Me._DataFormatString) Then
                    Me._DataFormatString = tmp_value
                    OnPropertyChanged(DataFormatStringPropertyName)
                End If
            End Set
        End Property

        Private _FieldName As String = ""
        Public Property FieldName As String
            Get
                Return Me._FieldName
            End Get
            Set
                ' A case-only change, such as from "name" to "Name", counts as a change here and
                ' notifies.
                Dim tmp_value = If(Value, "")
                If Not String.Equals(tmp_value, Me._FieldName) Then
                    Me._FieldName = tmp_value
                    OnPropertyChanged(FieldNamePropertyName)
                End If
            End Set
        End Property

        Private _Header As String = ""
        Public Property Header As String
            Get
                Return Me._Header
            End Get
            Set
                Dim tmp_value = If(Value, "")
                If Not String.Equals(tmp_value, Me._Header) Then
                    Me._Header = tmp_value
                    OnPropertyChanged(HeaderPropertyName)
                End If
            End Set
        End Property

        Private _IsFilterable As Boolean = False
        Public Property IsFilterable As Boolean
            Get
                Return Me._IsFilterable
            End Get
            Set
                If Value <> Me._IsFilterable Then
                    Me._IsFilterable = Value
                    OnPropertyChanged(IsFilterablePropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts True while IsFilterable starts False. The two are independent, and neither setter
        ''' touches the other.
        ''' </summary>
        Private _IsFilterActive As Boolean = True
        Public Property IsFilterActive As Boolean
            Get
                Return Me._IsFilterActive
            End Get
            Set
                If Value <> Me._IsFilterActive Then
                    Me._IsFilterActive = Value
                    OnPropertyChanged(IsFilterActivePropertyName)
                End If
            End Set
        End Property

        Private _IsReadOnly As Boolean = False
        Public Property IsReadOnly As Boolean
            Get
                Return Me._IsReadOnly
            End Get
            Set
                If Value <> Me._IsReadOnly Then
                    Me._IsReadOnly = Value
                    OnPropertyChanged(IsReadOnlyPropertyName)
                End If
            End Set
        End Property

        Private _IsSortable As Boolean = False
        Public Property IsSortable As Boolean
            Get
                Return Me._IsSortable
            End Get
            Set
                If Value <> Me._IsSortable Then
                    Me._IsSortable = Value
                    OnPropertyChanged(IsSortablePropertyName)
                End If
            End Set
        End Property

        Private _IsVisible As Boolean = False
        Public Property IsVisible As Boolean
            Get
                Return Me._IsVisible
            End Get
            Set
                If Value <> Me._IsVisible Then
                    Me._IsVisible = Value
                    OnPropertyChanged(IsVisiblePropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts at PositiveInfinity, the same default WPF uses for MaxWidth. Assigning Double.NaN
        ''' notifies on every assignment, even when NaN is already stored, because NaN &lt;&gt; NaN
        ''' evaluates to True.
        ''' </summary>
        Private _MaxWidth As Double = Double.PositiveInfinity
        Public Property MaxWidth As Double
            Get
                Return Me._MaxWidth
            End Get
            Set
                If Value <> Me._MaxWidth Then
                    Me._MaxWidth = Value
                    OnPropertyChanged(MaxWidthPropertyName)
                End If
            End Set
        End Property

        Private _SortDirection As ListSortDirection? = Nothing
        Public Property SortDirection As ListSortDirection?
            Get
                Return Me._SortDirection
            End Get
            Set
                ' Nullable.Equals treats two Nothing values as equal and Nothing versus a value as
                ' different. Clearing a set direction therefore notifies, but clearing one that is
                ' already Nothing does not.
                If Not Nullable.Equals(Value, Me._SortDirection) Then
                    Me._SortDirection = Value
                    OnPropertyChanged(SortDirectionPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts at -1 alongside a Nothing SortDirection. The setter stores any Integer as given
        ''' and does not check it against SortDirection.
        ''' </summary>
        Private _SortOrder As Integer = -1
        Public Property SortOrder As Integer
            Get
                Return Me._SortOrder
            End Get
            Set
                If Value <> Me._SortOrder Then
                    Me._SortOrder = Value
                    OnPropertyChanged(SortOrderPropertyName)
                End If
            End Set
        End Property

        Private _TextAlignment As TextAlignment = TextAlignment.Left
        Public Property TextAlignment As TextAlignment
            Get
                Return Me._TextAlignment
            End Get
            Set
                If Value <> Me._TextAlignment Then
                    Me._TextAlignment = Value
                    OnPropertyChanged(TextAlignmentPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' No initial value is assigned, so this starts as the default of GridViewLength. The
        ''' setter relies on the &lt;&gt; operator that the Telerik library defines for this type.
        ''' </summary>
        Private _Width As Global.Telerik.Windows.Controls.GridViewLength
        Public Property Width As Global.Telerik.Windows.Controls.GridViewLength
            Get
                Return Me._Width
            End Get
            Set
                If Value <> Me._Width Then
                    Me._Width = Value
                    Me.OnPropertyChanged(WidthPropertyName)
                End If
            End Set
        End Property

    End Class
End Namespace
