' Turns a free-text search string into a grid filter for Telerik data controls. Setting SearchTerm
' splits the string into terms, builds one CustomFilterDescriptor per term over the current
' columns and holds them in an And composite, so a row must satisfy every term.
' CreateFilterExpression hands the composite's expression to the grid, with fixed true or false
' results for empty, missing or failing input. IsEnabled controls whether the composite gets
' filled at all.
Imports System.Linq.Expressions
Imports System.Text.RegularExpressions
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Namespace Common.VB.Classes
Public Class TextSearchFilterDescriptor
    Inherits Telerik.Windows.Data.FilterDescriptorBase

    Public Const ColumnsPropertyName As String = "Columns"
    Public Const SearchTermPropertyName As String = "SearchTerm"
    Public Const SearchTermsPropertyName As String = "SearchTerms"

    Private Shared ReadOnly FalseExpression As ConstantExpression = Expression.Constant(False)
    Private Shared ReadOnly TrueExpression As ConstantExpression = Expression.Constant(True)

    ''' <summary>
    ''' Rebuilt on each SearchTerm assignment and emptied when IsEnabled is turned off.
    ''' </summary>
    Private ReadOnly _CompositeFilterDescriptor As CompositeFilterDescriptor

    Private _Columns As IEnumerable(Of GridViewDataColumn)
    Public Property Columns As IEnumerable(Of GridViewDataColumn)
        Get
            Return Me._Columns
        End Get
        Set(value As IEnumerable(Of GridViewDataColumn))
            Me._Columns = value
            ' Only raises the change notification; existing filters are not rebuilt until
            ' SearchTerm is set again.
            MyBase.OnPropertyChanged(TextSearchFilterDescriptor.ColumnsPropertyName)
        End Set
    End Property

    Private _IsEnabled As Boolean = True
    Public Property IsEnabled As Boolean
        Get
            Return Me._IsEnabled
        End Get
        Set(value As Boolean)
            Me._IsEnabled = value

            ' Turning the flag back on does not refill the composite; the filters return on the
            ' next SearchTerm assignment.
            If Not Me._IsEnabled Then
                ' remove filters from composite filter
                Me._CompositeFilterDescriptor.FilterDescriptors.Clear()
            End If
        End Set
    End Property

    Private _SearchTerm As String = String.Empty
    Public Property SearchTerm As String
        Get
            Return Me._SearchTerm
        End Get
        Set(value As String)
            Me._SearchTerm = value

            ' Update the list of filters based on the current search terms.
            Me.UpdateFilters(Me.SearchTerms)

            ' Filters are rebuilt before the notifications are raised, so listeners see the
            ' updated composite. SearchTerms is notified too because its value is derived from
            ' SearchTerm.
            MyBase.OnPropertyChanged(TextSearchFilterDescriptor.SearchTermPropertyName)
            MyBase.OnPropertyChanged(TextSearchFilterDescriptor.SearchTermsPropertyName)
        End Set
    End Property

    Public ReadOnly Property SearchTerms As String()
        Get
            ' The split happens at spaces that have an even number of quotes on both sides, that
            ' is, outside quoted phrases. Terms are then trimmed of spaces and quotes, and empty
            ' ones are dropped. For example, foo "bar baz"  qux gives foo, bar baz and qux, and
            ' the double space yields an empty term that is discarded. With an odd number of
            ' quotes no space qualifies, so the whole string stays one term.
            Dim _SearchTerm As String = If(Me.SearchTerm, String.Empty)

            ' Match all text that sits outside of quotation marks (i.e. spaces).
            Dim _SplitSearchTerms As String() = Regex.Split(_SearchTerm, "(?<=^[^""]*(?:""[^""]*""[^""]*)*) (?=(?:[^""]*""[^""]*"")*[^""]*$)")

            Dim _SearchTerms = _SplitSearchTerms.ToList().Select(Function(strSearchTerm) strSearchTerm.Trim().Trim(Chr(34))).Where(Function(strSearchTerm) (Not String.IsNullOrEmpty(strSearchTerm)))
            Return _SearchTerms.ToArray()
        End Get
    End Property

    Public Sub New(ByVal columns As IEnumerable(Of GridViewDataColumn))
        Me._CompositeFilterDescriptor = New CompositeFilterDescriptor()
        ' And means every search term must match for a row to pass.
        Me._CompositeFilterDescriptor.LogicalOperator = FilterCompositionLogicalOperator.And

        Me.Columns = columns
    End Sub

    Protected Overrides Function CreateFilterExpression(ByVal parameterExpression As ParameterExpression) As Expression
        ' A search term of Nothing filters out every row, while an empty string keeps every row.
        If Microsoft.VisualBasic.IsNothing(Me.SearchTerm) Then
            Return TextSearchFilterDescriptor.FalseExpression
        ElseIf String.IsNullOrEmpty(Me.SearchTerm) Then
            Return TextSearchFilterDescriptor.TrueExpression
        End If

        ' If the composite cannot build an expression, the exception is swallowed and the filter
        ' lets every row through.
        Try
            Return Me._CompositeFilterDescriptor.CreateFilterExpression(parameterExpression)
        Catch
        End Try

        Return TextSearchFilterDescriptor.TrueExpression
    End Function

    Private Sub UpdateFilters(ByVal plisSearchTerms As IEnumerable(Of String))
        ' While disabled, the composite is left unchanged.
        If Not Me.IsEnabled Then
            Exit Sub
        End If
        ' Clear the current set of filters.
        Me._CompositeFilterDescriptor.FilterDescriptors.Clear()


        ' Generate a set of filters (one for each search term).
        For Each _SearchTerm As String In plisSearchTerms
            Me._CompositeFilterDescriptor.FilterDescriptors.Add(New CustomFilterDescriptor(Me.Columns) With
                                                                {
                                                                    .FilterValue = _SearchTerm
                                                                }
                                                               )
        Next
    End Sub
End Class
End Namespace
