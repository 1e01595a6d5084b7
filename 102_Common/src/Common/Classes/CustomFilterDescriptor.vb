Imports Telerik.Windows.Controls

Namespace Common.Classes

  ''' <summary>
  ''' The filter of one search term over the grid's columns that TextSearchFilterDescriptor combines: the one Common.VB
  ''' builds (Common.VB.Classes).
  ''' </summary>
  Public Class CustomFilterDescriptor
    Inherits Common.VB.Classes.CustomFilterDescriptor

    Public Sub New(columns As IEnumerable(Of GridViewDataColumn))
      MyBase.New(columns)
    End Sub

  End Class

End Namespace
