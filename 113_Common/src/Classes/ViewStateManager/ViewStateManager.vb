' Coordinates the ViewStateBase objects held in ViewStates for one view. Each public method runs
' the private steps on every item in a fixed order.
Imports System.Collections.ObjectModel

Namespace Classes.ViewStateManager
  Public Class ViewStateManager

#Region "Eigenschaften"

    Public ReadOnly Property ViewStates As New ObservableCollection(Of ViewStateBase)

#End Region

#Region "Interne Methoden"

    Private Sub Load()
      For Each ViewState As ViewStateBase In Me.ViewStates
        ViewState.Load()
      Next
    End Sub

    Private Sub MapFromView(ByVal pSourceView As System.Windows.FrameworkElement)
      For Each ViewState As ViewStateBase In Me.ViewStates
        ViewState.MapFromView(pSourceView)
      Next
    End Sub

    Private Sub MapToView(ByVal pDestView As System.Windows.FrameworkElement)
      For Each ViewState As ViewStateBase In Me.ViewStates
        ViewState.MapToView(pDestView)
      Next
    End Sub

    Private Sub Save()
      For Each ViewState As ViewStateBase In Me.ViewStates
        ViewState.Save()
      Next
    End Sub


#End Region

#Region "Öffentliche Methoden"

    Public Sub RestoreViewState(ByVal pView As System.Windows.FrameworkElement)
      ' The view is read first, so a state whose Load finds no stored value keeps the view's
      ' current values, and MapToView then writes those values back.
      Me.MapFromView(pView)
      Me.Load()
      Me.MapToView(pView)
    End Sub

    Public Sub StoreViewState(ByVal pView As System.Windows.FrameworkElement)
      ' Store reads first so Save writes what the view shows now.
      Me.MapFromView(pView)   ' Liest die aktuellen Werte im View in die Zustandswerte
      Me.Save()               ' Speichert die Zustandswerte
    End Sub

#End Region


  End Class
End Namespace
