Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Namespace Common.VB.Classes
    ''' <summary>
    ''' Filter of one search word over the given grid columns: a row passes when the text of any column's bound value
    ''' contains FilterValue (case ignored). TextSearchFilterDescriptor joins one per word; grids add it directly.
    ''' </summary>
    Public Class CustomFilterDescriptor
        Inherits FilterDescriptorBase

        Private _FilterValue As String = String.Empty

        Public Sub New(columns As IEnumerable(Of GridViewDataColumn))
            Me.Columns = columns
        End Sub

        Public Property Columns As IEnumerable(Of GridViewDataColumn)

        Public Property FilterValue As String
            Get
                Return _FilterValue
            End Get
            Set(value As String)
                _FilterValue = value
                OnPropertyChanged(NameOf(FilterValue))
            End Set
        End Property

        Protected Overrides Function CreateFilterExpression(parameterExpression As ParameterExpression) As Expression
            Return Expression.Call(Expression.Constant(Me), GetType(CustomFilterDescriptor).GetMethod(NameOf(Matches)), Expression.Convert(parameterExpression, GetType(Object)))
        End Function

        ''' <summary>True when FilterValue is empty or stands in the text of one of the columns' values of the item.</summary>
        Public Function Matches(item As Object) As Boolean
            If String.IsNullOrEmpty(FilterValue) Then Return True
            For Each col In If(Columns, Enumerable.Empty(Of GridViewDataColumn)())
                Dim b = TryCast(col.DataMemberBinding, Binding)
                If b Is Nothing OrElse b.Path Is Nothing Then Continue For
                Dim value As Object = item
                For Each part In b.Path.Path.Split("."c)
                    If value Is Nothing Then Exit For
                    Dim prop = TypeDescriptor.GetProperties(value).Find(part, True)
                    value = If(prop Is Nothing, Nothing, prop.GetValue(value))
                Next
                If value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso
                   value.ToString().IndexOf(FilterValue, StringComparison.CurrentCultureIgnoreCase) >= 0 Then Return True
            Next
            Return False
        End Function
    End Class
End Namespace
