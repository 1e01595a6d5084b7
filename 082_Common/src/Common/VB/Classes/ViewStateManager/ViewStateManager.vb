Imports System.Windows

Namespace Common.VB.Classes.ViewStateManager

    ''' <summary>   Håndterer view state                               </summary>
    Public Class ViewStateManager

#Region "Properties"

        ''' <summary>   Liste der TvViewState-Instanzen   </summary>
        Public ReadOnly Property ViewStates() As System.Collections.ObjectModel.ObservableCollection(Of ViewStateBase)

#End Region

#Region "Ctor"

        ''' <summary>   Erzeugt ein neues Objekt   </summary>
        Public Sub New()
            MyBase.New()

            ' Starts empty; with no entries RestoreViewState and StoreViewState do nothing.
            ' Entries run in collection order.
            _ViewStates = New System.Collections.ObjectModel.ObservableCollection(Of ViewStateBase)
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>   Liest alle Werte der View-States aus dem Speicher.   </summary>
        Private Sub Load()
            ' Called by RestoreViewState between MapFromView and MapToView, so a view state with
            ' nothing stored writes the view's current values back, adjusted by its own Load.
            For Each objViewState As ViewStateBase In ViewStates
                objViewState.Load()
            Next
        End Sub

        ''' <summary>   Übertrage alle Werte der View in die View-State-Klasse      </summary>
        ''' <param name="pSourceView">  Die Source View, deren Werte in diese Klasse übertragen werden. </param>
        Private Sub MapFromView(pSourceView As FrameworkElement)
            For Each objViewState As ViewStateBase In ViewStates
                ' Every entry receives the same view; a WindowViewState requires it to be a
                ' Window.
                objViewState.MapFromView(pSourceView)
            Next
        End Sub

        ''' <summary>   Übertrage alle Werte der View-State-Klasse in die View      </summary>
        ''' <param name="pDestView">    Die Destinations View, in die diese Werte geschrieben werden. </param>
        Private Sub MapToView(pDestView As FrameworkElement)
            For Each objViewState As ViewStateBase In ViewStates
                objViewState.MapToView(pDestView)
            Next
        End Sub

        ''' <summary>   Sichert alle Werte der View-State-Klasse in den Speicher     </summary>
        Private Sub Save()
            ' StoreViewState maps from the view first, so Save writes the view's current values
            ' rather than those from an earlier Load.
            For Each objViewState As ViewStateBase In ViewStates
                objViewState.Save()
            Next
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>   Restore the view state. First the view state is mapped from the view, then the values are 
        ''' loaded from persistant storage and at last the view state is mapped to the view again            </summary>
        ''' <param name="pView">    The view to restore its view state</param>
        Public Sub RestoreViewState(pView As FrameworkElement)
            ' sync the view state from the current view state
            MapFromView(pView)

            ' Load the view states from the persistant storage
            Load()

            ' sync the view state to the current view state
            MapToView(pView)
        End Sub

        ''' <summary>   Store the view state. First the view state is mapped from the view, then the values are saved in the persistant storage        </summary>
        ''' <param name="pView">    The view to store its view state</param>
        Public Sub StoreViewState(pView As FrameworkElement)
            ' First, map the view state from the view to make sure, the state contains the values of the current view 
            MapFromView(pView)

            ' Save the view state into the persistant store
            Save()
        End Sub

#End Region
    End Class
End Namespace
