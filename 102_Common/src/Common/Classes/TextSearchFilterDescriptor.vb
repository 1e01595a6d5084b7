' Builds a grid text-search filter from a single search string. Setting SearchTerm splits the
' string into words, creates one CustomFilterDescriptor per word over the current Columns, and
' places them in an internal composite that combines them with And. CreateFilterExpression then
' delegates to that composite, except for a missing or empty term. Columns must be assigned before
' SearchTerm, because the children take the columns when they are built. Turning IsEnabled off
' empties the composite.
Imports System.Linq.Expressions
Imports System.Collections.Generic
Imports System.Linq
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls

Namespace Common.Classes

    ''' <summary>
    ''' Represents CompositeFilterDescriptor
    ''' </summary>
    Public Class TextSearchFilterDescriptor

        Inherits FilterDescriptorBase

        Public Const ColumnsPropertyName As String = "Columns"
        Public Const SearchTermPropertyName As String = "SearchTerm"
        ''' <summary>
        ''' These shared constants are returned as whole filters. False matches no row and True
        ''' matches every row.
        ''' </summary>
        Private Shared ReadOnly FalseExpression As ConstantExpression = Expression.Constant(False)
        Private Shared ReadOnly TrueExpression As ConstantExpression = Expression.Constant(True)
        ''' <summary>
        ''' Owned by this descriptor and rebuilt on each SearchTerm change. The And operator means a
        ''' row must satisfy every word's child filter.
        ''' </summary>
        Private ReadOnly _CompositeFilterDescriptor As CompositeFilterDescriptor
        Private _Columns As IEnumerable(Of GridViewDataColumn)
        Private _IsEnabled As Boolean = True
        Private _SearchTerm As String = String.Empty

        ''' <summary>
        ''' Get or set the columns going to be filtered
        ''' </summary>
        Public Property Columns As IEnumerable(Of GridViewDataColumn)
            Get
                Return Me._Columns
            End Get
            Set(ByVal value As IEnumerable(Of GridViewDataColumn))
                Me._Columns = value
                MyBase.OnPropertyChanged(TextSearchFilterDescriptor.ColumnsPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Get or set the IsEnabled
        ''' </summary>
        Public Property IsEnabled As Boolean
            Get
                Return Me._IsEnabled
            End Get

            Set(ByVal value As Boolean)
                Me._IsEnabled = value

                ' Disabling removes all child filters. Re-enabling does not restore them; the next
                ' SearchTerm assignment rebuilds them.
                If Me._IsEnabled = False Then
                    Me._CompositeFilterDescriptor.FilterDescriptors.Clear()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the search term
        ''' </summary>
        Public Property SearchTerm As String
            Get
                Return Me._SearchTerm
            End Get
            Set(ByVal value As String)
                Me._SearchTerm = value
                ' The filters are rebuilt before the change notification, so anything reacting to
                ' it sees the new children.
                Me.UpdateFilters(Me._SearchTerm)
                MyBase.OnPropertyChanged(TextSearchFilterDescriptor.SearchTermPropertyName)
            End Set
        End Property


        ''' <summary>
        ''' Create instance of TextSearchFilterDescriptor
        ''' </summary>
        Public Sub New(ByVal columns As IEnumerable(Of GridViewDataColumn))
            Me._CompositeFilterDescriptor = New CompositeFilterDescriptor()
            Me._CompositeFilterDescriptor.LogicalOperator = FilterCompositionLogicalOperator.And
            ' The search term is still empty here, so no child filters exist yet.
            Me.Columns = columns
        End Sub

        ''' <summary>
        ''' Creates the filter expression
        ''' </summary>
        Protected Overrides Function CreateFilterExpression(ByVal parameterExpression As ParameterExpression) As Expression
            ' A Nothing term yields a filter that matches no row. An empty term yields one that
            ' matches every row.
            If IsNothing(SearchTerm) Then
                Return TextSearchFilterDescriptor.FalseExpression
            End If

            If String.IsNullOrEmpty(SearchTerm) Then
                Return TextSearchFilterDescriptor.TrueExpression
            End If

            ' If the composite fails to build an expression, the exception is swallowed and the
            ' grid shows every row through the True fallback below.
            Try
                Return Me._CompositeFilterDescriptor.CreateFilterExpression(parameterExpression)
            Catch
            End Try

            Return TextSearchFilterDescriptor.TrueExpression
        End Function

        ''' <summary>
        ''' Gets list of search terms from SearchTerms (split by whitespace)
        ''' </summary>
        ''' <returns></returns>
        ''' <example>
        '''     Sample 1 <br></br>
        '''     Search term: 213                               <br></br>
        '''     Result:      [213]                             <br></br>
        '''                                                    <br></br>
        '''     Sample 2 <br></br>
        '''     Search term: EMA SBAHN                         <br></br>
        '''     Result:      [EMA][SBAHN]                      <br></br>
        '''                                                    <br></br>
        ''' </example>
        Private Sub UpdateFilters(ByVal pstrSearchTerm As String)

            ' While disabled, the new term is stored but no filters are built. Existing children
            ' stay cleared.
            If Not Me.IsEnabled Then Return

            Dim SearchTerms As List(Of String)

            ' Nothing is treated as an empty string. Splitting is on the space character only, so
            ' a tab stays inside a word. For example, "EMA  SBAHN" gives ["EMA", "", "SBAHN"], and
            ' after trimming and removing empties this becomes [EMA][SBAHN].
            SearchTerms = (If(pstrSearchTerm,
                              ""
                              ).Split(New Char() {" "c}).ToList())

            ' Alle Suchbegriffe trimmen
            SearchTerms = SearchTerms.Select(Function(strSearchTerm As String)
                                                 Return strSearchTerm.Trim()
                                             End Function).ToList()

            ' Leere Suchbegriffe entfernen
            SearchTerms = SearchTerms.Where(Function(strSearchTerm As String)
                                                Return Not String.IsNullOrEmpty(strSearchTerm)
                                            End Function).ToList()

            Dim strTerm As String

            ' Clearing first ensures words from the previous term do not remain as filters.
            Me._CompositeFilterDescriptor.FilterDescriptors.Clear()

            For Each strTerm In SearchTerms
                ' Each child receives the Columns reference held at this moment. Assigning Columns
                ' later does not reach existing children until SearchTerm is set again.
                Me._CompositeFilterDescriptor.FilterDescriptors.Add(New CustomFilterDescriptor(Me.Columns) With {.FilterValue = strTerm})
            Next

        End Sub

    End Class
End Namespace
