' Represents one grid row that pairs an order position with its supplier row, plus a new price
' supplied separately and a selection flag. The read-only columns read through to the two models
' on each get. The constructor subscribes to the PropertyChanged events of both models.
Option Explicit On
Option Strict On

Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace ViewModels
Public Class BestellPosLieferViewModel : Inherits PropertyChangedBase
    Public Const AuswahlPropertyName As String = "Auswahl"
    Public Const BestellLieferantenModelPropertyName As String = "BestellLieferantenModel"
    Public Const BestellPositionenModelPropertyName As String = "BestellPositionenModel"

    Public Const LANNOVELPreisPropertyName As String = "LANNOVELPreis"

    ''' <summary>
    ''' Selection flag; MainWindowViewModel.SelectedArtikel collects the rows where it is True.
    ''' </summary>
    Private _Auswahl As Boolean
    Private _BestellLieferantenModel As BestellLieferant
    Private _BestellPositionenModel As BestellPosition
    ''' <summary>
    ''' Kept apart from LieferPreis, which reads the supplier row's PreisProEinheit, so the old and
    ''' new price can sit side by side.
    ''' </summary>
    Private _LANNOVELPreis As Double

    Public Property Auswahl As Boolean
        Get
            Return _Auswahl
        End Get
        Set(value As Boolean)
            ' Raises its notification on every assignment, even when the value is unchanged.
            _Auswahl = value
            OnPropertyChanged(AuswahlPropertyName)
        End Set
    End Property

    Public Property BestellLieferantenModel As BestellLieferant
        Get
            Return _BestellLieferantenModel
        End Get
        Set(value As BestellLieferant)
            _BestellLieferantenModel = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property BestellPositionenModel As BestellPosition
        Get
            Return _BestellPositionenModel
        End Get
        Set(value As BestellPosition)
            _BestellPositionenModel = value
            OnPropertyChanged()
        End Set
    End Property

    Public Property LANNOVELPreis As Double
        Get
            Return _LANNOVELPreis
        End Get
        Set(value As Double)
            _LANNOVELPreis = value
            OnPropertyChanged(LANNOVELPreisPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' The grid's columns: supplier article number, quantity, old price (the supplier row's) and name of the position.
    ''' </summary>
    Public ReadOnly Property LieferNr As String
        Get
            Return _BestellLieferantenModel.LieferNr
        End Get
    End Property

    Public ReadOnly Property Menge As Double
        Get
            Return _BestellPositionenModel.Menge
        End Get
    End Property

    Public ReadOnly Property LieferPreis As Double
        Get
            Return _BestellLieferantenModel.PreisProEinheit
        End Get
    End Property

    Public ReadOnly Property LieferName As String
        Get
            Return _BestellPositionenModel.Kurztext
        End Get
    End Property

    Private Sub Evt_BestellLieferanten_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Dim strPropertyName As String = e.PropertyName


    End Sub

    Private Sub Evt_BestellPositionen_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Dim strPropertyName As String = e.PropertyName

    End Sub

    ''' <summary>
    ''' Both models must be non-Nothing: the AddHandler calls dereference them and throw otherwise,
    ''' and every read-only column relies on them too. Fields are set directly, so no change events
    ''' fire during construction. The subscriptions give each model a reference to this row for as
    ''' long as the model lives.
    ''' </summary>
    Public Sub New(pBestellPosModel As BestellPosition, pBestellLieferantModel As BestellLieferant, pLANNOVELPreis As Double)
        _BestellPositionenModel = pBestellPosModel
        _BestellLieferantenModel = pBestellLieferantModel
        _LANNOVELPreis = pLANNOVELPreis

        AddHandler _BestellPositionenModel.PropertyChanged, AddressOf Evt_BestellPositionen_PropertyChanged
        AddHandler _BestellLieferantenModel.PropertyChanged, AddressOf Evt_BestellLieferanten_PropertyChanged

    End Sub

End Class
End Namespace
