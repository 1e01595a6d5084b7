Imports System.Collections.Generic
Imports System.Linq.Expressions
Imports System.Text.RegularExpressions
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Namespace Common.Classes
''' <summary>
''' Free-text grid filter. Each search term becomes one CustomFilterDescriptor over all columns.
''' </summary>
Public Class TextSearchFilterDescriptor : Inherits FilterDescriptorBase
  Public Const ColumnsPropertyName As String = "Columns"
  Public Const SearchTermPropertyName As String = "SearchTerm"
  Public Const SearchTermsPropertyName As String = "SearchTerms"
  Private Shared ReadOnly FalseExpression As ConstantExpression = Expression.Constant(False)
  Private Shared ReadOnly TrueExpression As ConstantExpression = Expression.Constant(True)
  Private ReadOnly _CompositeFilterDescriptor As New CompositeFilterDescriptor()
  Private _Columns As IEnumerable(Of GridViewDataColumn)
  Private _IsEnabled As Boolean = True
  Private _SearchTerm As String = String.Empty

  ''' <summary>
  ''' Initializes a new instance of the <see cref="TextSearchFilterDescriptor"/> class.
  ''' </summary>
  ''' <param name="columns">The columns.</param>
  Public Sub New(ByVal columns As IEnumerable(Of GridViewDataColumn))
    ' And: a row must match every term.
    Me._CompositeFilterDescriptor.LogicalOperator = (FilterCompositionLogicalOperator.[And])
    Me.Columns = columns
  End Sub

  ''' <summary>
  ''' Gets or sets a value indicating whether this <see cref="TextSearchFilterDescriptor"/> is 
  ''' enabled.
  ''' </summary>
  ''' <value>
  ''' <c>true</c> if enabled; otherwise, <c>false</c>.
  ''' </value>
  Public Overloads Property IsEnabled() As Boolean
    Get
      Return Me._IsEnabled
    End Get
    Set(ByVal value As Boolean)
      Me._IsEnabled = value
      ' Disabling clears the built filters. Re-enabling does not rebuild them until SearchTerm is
      ' set again.
      If Me._IsEnabled Then Return
      Me._CompositeFilterDescriptor.FilterDescriptors.Clear()
    End Set
  End Property

  '// Property for binding to filter text in the search column of the table 
  Public Property SearchTerm As String
    Get
      Return Me._SearchTerm
    End Get
    Set(ByVal term As String)
      Me._SearchTerm = term
      ' Filters are rebuilt before the change notifications, so listeners re-evaluating the filter
      ' see the new terms.
      Me.UpdateFilters(Me.SearchTerms)
      ' // Notifies changes in the properties with names "SearchTerm" 
      ' // and "SearchTerms".
      Me.OnPropertyChanged(TextSearchFilterDescriptor.SearchTermPropertyName)
      Me.OnPropertyChanged(TextSearchFilterDescriptor.SearchTermsPropertyName)
    End Set
  End Property

  '// The search term is split by spaces if they are NOT "escaped" 
  '// with double quotes. The words are trimmed of quotes - those 
  '// that have quotes are the words that HAD spaces in them. 
  Public ReadOnly Property SearchTerms() As String()
    Get
      ' A space splits only if an even number of quotes lies before it and after it. abc "foo bar"
      ' x gives abc, "foo bar", x. With unbalanced quotes, spaces are not split.
      Dim splitTerm As String() = Regex.Split(If(Me.SearchTerm, ""), "(?<=^[^""]*(?:""[^""]*""[^""]*)*) (?=(?:[^""]*""[^""]*"")*[^""]*$)")
      ' Only quotes at either end are removed; inner quotes stay. Empty pieces from repeated
      ' spaces are dropped.
      Return (From strSearchTerm In splitTerm.ToList Select strTrimmed = strSearchTerm.Trim().Trim({""""c}) Where Not String.IsNullOrEmpty(strTrimmed)).ToArray
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the columns.
  ''' </summary>
  ''' <value>The columns.</value>
  Public Property Columns As IEnumerable(Of GridViewDataColumn)
    Get
      Return Me._Columns
    End Get
    Set(ByVal value As IEnumerable(Of GridViewDataColumn))
      Me._Columns = value
      Me.OnPropertyChanged(ColumnsPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' An empty term matches all rows, and Nothing matches none. If building the composite expression
  ''' throws, all rows are shown.
  ''' </summary>
  Protected Overrides Function CreateFilterExpression(ByVal parameterExpression As ParameterExpression) As Expression
    If Not IsNothing(SearchTerm) AndAlso String.IsNullOrEmpty(Me.SearchTerm) Then Return TextSearchFilterDescriptor.TrueExpression
    If IsNothing(SearchTerm) Then Return TextSearchFilterDescriptor.FalseExpression
    Try
      Return Me._CompositeFilterDescriptor.CreateFilterExpression(parameterExpression)
    Catch
    End Try
    Return TextSearchFilterDescriptor.TrueExpression
  End Function

  Private Sub UpdateFilters(ByVal plisSearchTerms As IEnumerable(Of String))
    If Not Me.IsEnabled Then Return
    Me._CompositeFilterDescriptor.FilterDescriptors.Clear()

    Dim strSearchTerm As String
    For Each strSearchTerm In plisSearchTerms
      ' Uses the columns as they are now. Setting Columns alone does not rebuild these filters.
      Me._CompositeFilterDescriptor.FilterDescriptors.Add(New CustomFilterDescriptor(Me.Columns()) With {.FilterValue = strSearchTerm})
    Next strSearchTerm
  End Sub
End Class
End Namespace
