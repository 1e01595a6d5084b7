' Base for observable item lists that exposes a lazily built Telerik queryable view over the items
' and a sorted snapshot read through it. SortierteListe refreshes the view first, then flattens
' the groups in group order when grouping is active, and otherwise takes the view's items in view
' order.
Imports System.Collections.ObjectModel

Namespace Classes
  Public MustInherit Class ListeBase(Of T)
    Inherits Common.VB.Classes.PropertyChangedBase

    Public ReadOnly Property Liste As New ObservableCollection(Of T)

    Private _QCV As Telerik.Windows.Data.QueryableCollectionView
    Public ReadOnly Property QCV As Telerik.Windows.Data.QueryableCollectionView
      Get
        ' Created only once, so any sorting or grouping set on the view persists across reads.
        If IsNothing(_QCV) Then _QCV = New Telerik.Windows.Data.QueryableCollectionView(_Liste)
        Return _QCV
      End Get
    End Property

    Public ReadOnly Property SortierteListe As List(Of T)
      Get
        Me.QCV.Refresh()

        Dim lisRet As List(Of T) = Nothing
        If Not IsNothing(Me.QCV.Groups) AndAlso Me.QCV.Groups.Count > 0 Then
          Dim lis As List(Of Telerik.Windows.Data.QueryableCollectionViewGroup) = Me.QCV.Groups.OfType(Of Telerik.Windows.Data.QueryableCollectionViewGroup).ToList
          lisRet = lis.SelectMany(Function(g) g.Items.OfType(Of T)).ToList
        Else
          lisRet = Me.QCV.OfType(Of T).ToList
        End If
        Return lisRet
      End Get
    End Property

  End Class
End Namespace
