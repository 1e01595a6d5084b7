' Holds the editable ZeitwertViewModel entries of one record and tracks whether anything has
' changed. The constructor hooks the collection's CollectionChanged event. After that, each added
' entry gets a PropertyChanged subscription, so adding, removing or editing any entry sets
' IsDirty. Removed entries are unsubscribed and appended to GelöschteZeitwerte.
' _AbonnierteZeitwerte mirrors the subscribed entries, so removals by Clear, which reports no old
' items, can still be found. Exceptions in the handlers are shown in a message box instead of
' propagating.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs

Namespace ViewModels

    Public Class ZeitwerteViewModel
        Inherits PropertyChangedBase


        ''' <summary>
        ''' Only grows. Nothing here clears it or takes an entry out, even if that entry is added
        ''' back to Zeitwerte later.
        ''' </summary>
        Private ReadOnly _GelöschteZeitwerte As New List(Of ZeitwertViewModel)

        ''' <summary>
        ''' The entries that currently carry the PropertyChanged handler. The Reset branch compares
        ''' against this list.
        ''' </summary>
        Private ReadOnly _AbonnierteZeitwerte As New List(Of ZeitwertViewModel)

        Public ReadOnly Property GelöschteZeitwerte As List(Of ZeitwertViewModel)
            Get
                Return _GelöschteZeitwerte
            End Get
        End Property

        Public Const IsDirtyPropertyName As String = "IsDirty"

        Private _IsDirty As Boolean

        ''' <summary>
        ''' This class only ever sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(ByVal value As Boolean)
                ' Logs every assignment, including ones that change nothing.
                Logging.Logger.WriteEntry(Me.GetType.Name & ".IsDirty = " & value.ToString, TraceEventType.Verbose, "")
                If value <> _IsDirty Then
                    _IsDirty = value
                    OnPropertyChanged(IsDirtyPropertyName)
                End If
            End Set
        End Property

        Public Const ZeitwertePropertyName As String = "Zeitwerte"

        Private ReadOnly _Zeitwerte As New ObservableCollection(Of ZeitwertViewModel)

        Public ReadOnly Property Zeitwerte As ObservableCollection(Of ZeitwertViewModel)
            Get
                Return _Zeitwerte
            End Get
        End Property

        Private Sub Evt_Zeitwerte_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            Try
                If Not IsNothing(e.NewItems) Then
                    For Each lZeitwertvm As ZeitwertViewModel In e.NewItems
                        ' Removing before adding keeps the handler attached at most once if the
                        ' same entry arrives again. Removing a handler that is not attached does
                        ' nothing.
                        RemoveHandler lZeitwertvm.PropertyChanged, AddressOf Evt_Zeitwert_PropertyChanged
                        AddHandler lZeitwertvm.PropertyChanged, AddressOf Evt_Zeitwert_PropertyChanged
                        If Not _AbonnierteZeitwerte.Contains(lZeitwertvm) Then _AbonnierteZeitwerte.Add(lZeitwertvm)
                    Next
                End If

                ' Clear raises Reset without OldItems, so entries removed by Clear are found by
                ' comparing the subscribed entries with the collection.
                If e.Action = NotifyCollectionChangedAction.Reset Then
                    ' Loops over a copy because the loop body removes from _AbonnierteZeitwerte.
                    For Each lZeitwertvm As ZeitwertViewModel In New List(Of ZeitwertViewModel)(_AbonnierteZeitwerte)
                        If Not _Zeitwerte.Contains(lZeitwertvm) Then
                            RemoveHandler lZeitwertvm.PropertyChanged, AddressOf Evt_Zeitwert_PropertyChanged
                            GelöschteZeitwerte.Add(lZeitwertvm)
                            _AbonnierteZeitwerte.Remove(lZeitwertvm)
                        End If
                    Next
                End If

                ' Move reports the same entry in both OldItems and NewItems. Skipping it keeps the
                ' entry subscribed and out of GelöschteZeitwerte. On Replace, the old entry is
                ' recorded here and the new one was subscribed above.
                If Not IsNothing(e.OldItems) AndAlso e.Action <> NotifyCollectionChangedAction.Move Then
                    For Each lZeitwertvm As ZeitwertViewModel In e.OldItems
                        RemoveHandler lZeitwertvm.PropertyChanged, AddressOf Evt_Zeitwert_PropertyChanged
                        'Alte Zeitwerte werden zum Löschen vorgemerkt
                        GelöschteZeitwerte.Add(lZeitwertvm)
                        _AbonnierteZeitwerte.Remove(lZeitwertvm)
                    Next
                End If

                'Datensatz gilt als verändert
                IsDirty = True
                ' Runs for every action, Move included, so a reorder also marks the record
                ' changed.
                OnPropertyChanged(ZeitwertePropertyName)

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        ''' <summary>
        ''' Any property change on any subscribed entry counts as a change to the record.
        ''' </summary>
        Private Sub Evt_Zeitwert_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            Try
                'Datensatz gilt als verändert
                IsDirty = True

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub


        Public Sub New()
            ' The collection starts empty, so every entry passes through this handler and gets
            ' subscribed.
            AddHandler _Zeitwerte.CollectionChanged, AddressOf Evt_Zeitwerte_CollectionChanged
        End Sub

    End Class

End Namespace
