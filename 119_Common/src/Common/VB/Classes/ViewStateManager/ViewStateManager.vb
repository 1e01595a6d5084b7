' Keeps a list of view states and runs them together against one view. Restoring reads the view's
' current values into each state, loads the stored values over them and writes the result back.
' Storing reads the view into each state and saves it.
Imports System.Collections.ObjectModel
Imports System.Windows
Namespace Common.VB.Classes.ViewStateManager
    Public Class ViewStateManager
        ''' <summary>
        ''' Entries are processed in collection order; with an empty collection every call does
        ''' nothing.
        ''' </summary>
        Public ReadOnly Property ViewStates() As ObservableCollection(Of ViewStateBase)

        Public Sub New()
            Me._ViewStates = New ObservableCollection(Of ViewStateBase)()
        End Sub

        Private Sub Load()
            For Each vsViewState In Me.ViewStates
                vsViewState.Load()
            Next
        End Sub

        Private Sub MapFromView(pSourceView As FrameworkElement)
            For Each vsViewState In Me.ViewStates
                vsViewState.MapFromView(pSourceView)
            Next
        End Sub

        Private Sub MapToView(pDestView As FrameworkElement)
            For Each vsViewState In Me.ViewStates
                vsViewState.MapToView(pDestView)
            Next
        End Sub
        Private Sub Save()
            For Each vsViewState In Me.ViewStates
                vsViewState.Save()
            Next
        End Sub

        ''' <summary>
        ''' Mapping from the view first gives each state the view's current values, which stay in
        ''' place when nothing is stored.
        ''' </summary>
        Public Sub RestoreViewState(pView As FrameworkElement)
            Me.MapFromView(pView)
            Me.Load()
            Me.MapToView(pView)
        End Sub
        Public Sub StoreViewState(pView As FrameworkElement)
            Me.MapFromView(pView)
            Me.Save()
        End Sub

    End Class
End Namespace
