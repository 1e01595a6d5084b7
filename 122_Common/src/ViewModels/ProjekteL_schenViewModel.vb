' Holds the projects offered for deletion as ProjektAuswahlViewModel wrappers and exposes them
' through a Telerik QueryableCollectionView for filtering, sorting and grouping. SetProjekte
' replaces the whole list. ProjekteDeleteList reads the view's current result rather than the raw
' collection, so it returns only entries that pass the active filter and are selected. IsBusy and
' Progress carry busy and progress state for the dialog.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Telerik.Windows.Data

Namespace ViewModels

    ''' <summary>
    ''' VM for <see cref="Views.ProjekteLöschenDialog"/>
    ''' </summary>
    Public Class ProjekteLöschenViewModel
        Inherits PropertyChangedBase


        Public Const IsBusyPropertyName As String = "IsBusy"

        Private _IsBusy As Boolean

        Public Property IsBusy As Boolean
            Get
                Return _IsBusy
            End Get
            Set(ByVal value As Boolean)
                ' Assigns and notifies on every set, even when the value is unchanged.
                _IsBusy = value
                OnPropertyChanged(IsBusyPropertyName)
            End Set
        End Property

        Private _Progress As ProgressViewModel

        Public ReadOnly Property Progress As ProgressViewModel
            Get
                ' Created lazily on first read; every later read returns the same instance.
                If IsNothing(_Progress) Then
                    _Progress = New ProgressViewModel
                End If

                Return _Progress
            End Get
        End Property


        Public Const ProjektePropertyName As String = "Projekte"

        Private _Projekte As New ObservableCollection(Of ProjektAuswahlViewModel)

        Public ReadOnly Property Projekte As ObservableCollection(Of ProjektAuswahlViewModel)
            Get
                Return _Projekte
            End Get
        End Property

        Public ReadOnly Property ProjekteDeleteList As List(Of EvdaVel.Shared.Models.WebProjekt)
            Get
                ' Recomputed on each read. For example, with 5 projects, a filter showing 3 and 2
                ' of those ticked, it returns those 2 WebProjekt models; a ticked project hidden
                ' by the filter is left out.
                Return Me.ProjekteGefiltert.Where(Function(pavm) pavm.IsSelected).Select(Function(pavm) pavm.Model).ToList
            End Get
        End Property

        Private _ProjekteDeleteList As List(Of EvdaVel.Shared.Models.WebProjekt)


        Private _ProjekteQCV As QueryableCollectionView

        Public ReadOnly Property ProjekteQCV As QueryableCollectionView
            Get
                If IsNothing(_ProjekteQCV) Then
                    ' Built lazily over _Projekte. That collection is only cleared and refilled,
                    ' never replaced, so the view keeps tracking it.
                    _ProjekteQCV = New QueryableCollectionView(_Projekte)
                End If

                Return _ProjekteQCV
            End Get
        End Property

        ''' <summary>
        ''' Projekte als Collection, damit auch MehrfachSelektion geht
        ''' </summary>
        Public ReadOnly Property ProjekteGefiltert As List(Of ProjektAuswahlViewModel)
            Get
                ' Refresh makes the view apply its current filter, sort and grouping before the
                ' items are read.
                ProjekteQCV.Refresh()
                ' When grouped, the items are taken group by group and flattened, so the order
                ' follows the groups. Otherwise the view's flat order is used.
                If Not IsNothing(ProjekteQCV.Groups) AndAlso ProjekteQCV.Groups.Count > 0 Then
                    Return ProjekteQCV.Groups.OfType(Of QueryableCollectionViewGroup).ToList.SelectMany(Function(g) g.Items.OfType(Of ProjektAuswahlViewModel)).ToList
                Else
                    Return ProjekteQCV.OfType(Of ProjektAuswahlViewModel).ToList
                End If
            End Get
        End Property

        Public Sub SetProjekte(plisProjekte As IEnumerable(Of EvdaVel.Shared.Models.WebProjekt))
            _Projekte.Clear()
            ' Each call wraps the projects in new ProjektAuswahlViewModel instances, so earlier
            ' IsSelected ticks are discarded. Every Add raises its own CollectionChanged.
            For Each lProjekt As ProjektAuswahlViewModel In plisProjekte.Select(Function(p) New ProjektAuswahlViewModel(p)).ToList
                _Projekte.Add(lProjekt)
            Next
            OnPropertyChanged(ProjektePropertyName)
        End Sub

        Public Sub New()

        End Sub


    End Class

End Namespace
