''' <summary>
''' Holds a collection of DrohnenDaten and the current selection, raising a property-changed
''' notification whenever one of the three properties is replaced; adding items to a collection
''' raises nothing here. SelectedDrohnenDaten starts as a freshly constructed DrohnenDaten, while
''' SelectedDrohnenDatens stays Nothing until the view assigns its grid selection. ClearSelection
''' sets IsSelected to False on every item of DrohnenDaten but leaves both selection properties as
''' last assigned.
''' </summary>
Public Class DatenWerteViewModel
    Inherits Common.VB.Classes.PropertyChangedBase
    Sub New()

    End Sub
    Private _DrohnenDaten As New ObjectModel.ObservableCollection(Of ViewModels.DrohnenDaten)
    Public Property DrohnenDaten As ObjectModel.ObservableCollection(Of ViewModels.DrohnenDaten)
        Get
            Return _DrohnenDaten
        End Get
        Set(value As ObjectModel.ObservableCollection(Of ViewModels.DrohnenDaten))
            _DrohnenDaten = value
            OnPropertyChanged("DrohnenDaten")
        End Set
    End Property

    Private _SelectedDrohnenDaten As New ViewModels.DrohnenDaten
    Public Property SelectedDrohnenDaten As ViewModels.DrohnenDaten
        Get
            Return _SelectedDrohnenDaten
        End Get
        Set(value As ViewModels.DrohnenDaten)
            _SelectedDrohnenDaten = value
            OnPropertyChanged("SelectedDrohnenDaten")
        End Set
    End Property

    Private _SelectedDrohnenDatens As ObjectModel.ObservableCollection(Of ViewModels.DrohnenDaten)
    Public Property SelectedDrohnenDatens As ObjectModel.ObservableCollection(Of ViewModels.DrohnenDaten)
        Get
            Return _SelectedDrohnenDatens
        End Get
        Set(value As ObjectModel.ObservableCollection(Of ViewModels.DrohnenDaten))
            _SelectedDrohnenDatens = value
            OnPropertyChanged("SelectedDrohnenDatens")
        End Set
    End Property

    Friend Sub ClearSelection()
        For Each x In Me.DrohnenDaten
            x.IsSelected = False
        Next
    End Sub

End Class
