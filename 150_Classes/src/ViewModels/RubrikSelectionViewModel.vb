' Backs a checkable list for choosing ArbAufRubrik entries. RefreshItemsSource rebuilds the list
' as a leading "ohne Zuordnung" entry with no data object, followed by one entry per given rubric,
' and carries the previous checks over by GUID. The Selected properties are recomputed from the
' checked items on every read. ConfirmSelectionCommand raises SelectionConfirmed, and
' SelectAllItemsCommand checks every entry.
Imports System.Collections.ObjectModel
Imports Telerik.Windows.Controls

Namespace ViewModels
  Public Class RubrikSelectionViewModel

#Region "Private Nested Classes"

#End Region

#Region "Private Properties"
    ''' <summary>
    ''' Carries no data; handlers read the Selected properties from the sender.
    ''' </summary>
    Public Event SelectionConfirmed As EventHandler
#End Region

#Region "Properties"
    Public ReadOnly Property ConfirmSelectionCommand As DelegateCommand
    Public ReadOnly Property ItemsSource As New ObservableCollection(Of Classes.CheckableListItem(Of RubrikViewModel))
    Public ReadOnly Property SelectAllItemsCommand As DelegateCommand

    Public ReadOnly Property SelectedRubriken As List(Of Common.VB.Data.Entities.ArbAufRubrik)
      Get
        ' The leading entry has no data object, so when it is checked the list contains Nothing,
        ' which stands for "ohne Zuordnung".
        Return Me.ItemsSource.Where(Function(i) i.IsChecked).Select(Function(i) i.DataObject?.Model).ToList
      End Get
    End Property

    Public ReadOnly Property SelectedRubrikenGUIDs As List(Of String)
      Get
        Return Me.SelectedRubriken.Select(Function(r) r?.ArbAufRubrikGUID).ToList
      End Get
    End Property

    Public ReadOnly Property SelectedRubrikenTitle As String
      Get
        ' The count includes the leading entry. With it plus three rubrics, checking two entries
        ' gives their joined names, checking all four gives "alle", and checking none gives
        ' "kein".
        If Me.SelectedRubriken.Count > 0 Then
          If Me.SelectedRubriken.Count <> Me.ItemsSource.Count Then
            Return String.Join(", ", Me.SelectedRubriken.Select(Function(r) If(r?.Bezeichnung, "ohne Zuordnung")))
          Else
            Return "alle"
          End If
        Else
          Return "kein"
        End If
      End Get
    End Property

#End Region

#Region "Private Methods"
    Private Sub Cmd_ConfirmSelection(pObj As Object)
      RaiseEvent SelectionConfirmed(Me, EventArgs.Empty)
    End Sub

    Private Sub Cmd_SelectAllItems(pObj As Object)
      Me.SelectAllItems()
    End Sub
#End Region

#Region "Command Methods"

#End Region

#Region "Public Methods"
    Public Sub RefreshItemsSource(plisRubriken As List(Of Common.VB.Data.Entities.ArbAufRubrik))
      ' Captured before Clear because it is computed from ItemsSource; read afterwards, it would
      ' always be empty.
      Dim AlteAuswahl As List(Of String) = Me.SelectedRubrikenGUIDs
      Me.ItemsSource.Clear()
      Me.ItemsSource.Add(New Classes.CheckableListItem(Of RubrikViewModel)(Nothing, Function(rvm) "ohne Zuordnung"))
      ' A Nothing list throws here, after the old entries have already been cleared.
      plisRubriken.ForEach(Sub(r)
                             Me.ItemsSource.Add(New Classes.CheckableListItem(Of RubrikViewModel)(New RubrikViewModel(r), Function(rvm) rvm.Bezeichnung))
                           End Sub)
      ' Matching is by GUID, so rebuilt objects for the same rubric stay checked. A Nothing in the
      ' old selection makes Contains(Nothing) true, so the leading entry keeps its check.
      Me.ItemsSource.ToList.ForEach(Sub(i)
                                      i.IsChecked = AlteAuswahl.Contains(i.DataObject?.ArbAufRubrikGUID)
                                    End Sub)
    End Sub
    Public Sub SelectAllItems()
      Me.ItemsSource.ToList.ForEach(Sub(i) i.IsChecked = True)
    End Sub
#End Region

#Region "Constructor"
    Public Sub New()
      Me.ConfirmSelectionCommand = New DelegateCommand(AddressOf Me.Cmd_ConfirmSelection)
      Me.SelectAllItemsCommand = New DelegateCommand(AddressOf Me.Cmd_SelectAllItems)
    End Sub

#End Region

  End Class
End Namespace
