' Backs the main window with a fixed ObservableCollection of grid rows, an info line, and the set
' of ticked rows computed on request.
Option Explicit On
Option Strict On

Imports System.Collections.ObjectModel

Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Imports WellaLia

Namespace ViewModels
Public Class MainWindowViewModel

    Public Const InfoZeilePropertyName As String = "InfoZeile"
    Public Const SelectedArtikelPropertyName As String = "SelectedArtikel"

    ''' <summary>
    ''' Created once and exposed read-only, so bindings keep the same collection; rows are added to
    ''' and removed from it rather than replacing it.
    ''' </summary>
    Private _BestellPositionenLieferanten As New ObservableCollection(Of BestellPosLieferViewModel)
    Private _InfoZeile As String


    Public ReadOnly Property BestellPositionenLieferanten As ObservableCollection(Of BestellPosLieferViewModel)
        Get
            Return _BestellPositionenLieferanten
        End Get
    End Property

    Public Property InfoZeile As String
        Get
            Return _InfoZeile
        End Get
        Set(value As String)
            _InfoZeile = value
        End Set
    End Property

    Public ReadOnly Property SelectedArtikel As List(Of BestellPosLieferViewModel)
        Get
            ' Builds a new list on every read, in collection order: with three rows where the
            ' first and third are ticked, it returns those two. Later ticks do not change a list
            ' already returned.
            Dim lisSelected As List(Of BestellPosLieferViewModel) = BestellPositionenLieferanten.Where(
                Function(vm) vm.Auswahl).ToList()

            Return lisSelected
        End Get
    End Property

End Class
End Namespace
