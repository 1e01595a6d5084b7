' Runs every registered view state through the same steps as one unit; the two public methods set
' the order in which those steps run.
Imports System.Collections.ObjectModel
Imports System.Windows

Namespace Common.Classes.ViewStateManager
Public Class ViewStateManager

    Private _ViewStates As New ObservableCollection(Of ViewStateBase)
    Public ReadOnly Property ViewStates() As ObservableCollection(Of ViewStateBase)
        Get
            Return _ViewStates
        End Get
    End Property

    Private Sub Load()
        For Each vs As ViewStateBase In ViewStates
            vs.Load()
        Next vs
    End Sub

    Private Sub MapFromView(ByVal pSourceView As FrameworkElement)
        For Each vs As ViewStateBase In ViewStates
            vs.MapFromView(pSourceView)
        Next vs
    End Sub

    Private Sub MapToView(ByVal pDestView As FrameworkElement)
        For Each vs As ViewStateBase In ViewStates
            vs.MapToView(pDestView)
        Next vs
    End Sub

    Private Sub Save()
        For Each vs As ViewStateBase In ViewStates
            vs.Save()
        Next vs
    End Sub

    ''' <summary>
    ''' MapFromView runs first so each state holds the view's current values, Load then overwrites
    ''' them only where something is stored, and MapToView writes the result back to the view.
    ''' </summary>
    Public Sub RestoreViewState(pView As FrameworkElement)
        MapFromView(pView)
        Load()
        MapToView(pView)
    End Sub

    ''' <summary>
    ''' The current state is captured before Save, because each Save only writes out the values its
    ''' object already holds.
    ''' </summary>
    Public Sub StoreViewState(pView As FrameworkElement)
        MapFromView(pView)
        Save()
    End Sub
End Class
End Namespace
