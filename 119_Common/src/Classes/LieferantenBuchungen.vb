' Keeps a list of supplier booking view models that can be filtered by invoice status, and builds
' a German count text such as "3 geprüfte Rechnungen". Setting StatusFilter replaces the filter
' descriptor on QCV, and the four boolean properties act as radio-style setters that all go
' through StatusFilter. The constructor subscribes to QCV and Liste. Each item added to Liste has
' its model's PropertyChanged hooked, so a status change on any booking refreshes the count text
' and is passed on through LieferantenBuchungPropertyChanged. Clear unhooks every model before
' emptying the list.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports ViewModels

Namespace Classes
    Public Class LieferantenBuchungen
        Inherits ListeBase(Of LieferantenBuchungViewModel)


#Region "Ereignisse"
        ''' <summary>
        ''' Raised with the view model in Liste whose Model is the changed object as sender, or
        ''' Nothing if no item matches.
        ''' </summary>
        Public Event LieferantenBuchungPropertyChanged As PropertyChangedEventHandler
#End Region


#Region "Properties"
        Public Const AnzahlRechnungenPropertyName As String = "AnzahlRechnungen"
        Public ReadOnly Property AnzahlRechnungen As String
            Get
                Dim result As String
                ' An empty filter adds nothing; otherwise the filter gets an adjective ending, so
                ' "geprüft" becomes "geprüfte " and the text reads "eine geprüfte Rechnung".
                Dim qualitaet As String = If(String.IsNullOrEmpty(StatusFilter), "", StatusFilter & "e ")

                ' Examples: 0 items with no filter give "keine Rechnung"; 3 items with filter
                ' "abgelehnt" give "3 abgelehnte Rechnungen".
                Select Case SortierteListe.Count
                    Case 0
                        result = $"keine {qualitaet}Rechnung"
                    Case 1
                        result = $"eine {qualitaet}Rechnung"
                    Case Else
                        result = $"{(SortierteListe.Count.ToString)} {qualitaet}Rechnungen"
                End Select

                Return result
            End Get
        End Property

        Public Const BearbeiterAuswahlListePropertyName As String = "BearbeiterAuswahlListe"
        Private _BearbeiterAuswahlListe As List(Of VelvelorPasswd)
        Public Property BearbeiterAuswahlListe As List(Of VelvelorPasswd)
            Get
                Return _BearbeiterAuswahlListe
            End Get
            Set(value As List(Of VelvelorPasswd))
                _BearbeiterAuswahlListe = value
                OnPropertyChanged(BearbeiterAuswahlListePropertyName)
            End Set
        End Property

        Public Const StatusFilterPropertyName As String = "StatusFilter"
        Private _StatusFilter As String = ""
        Public Property StatusFilter As String
            Get
                Return _StatusFilter
            End Get
            Set(value As String)
                ' Nothing is stored as "", so StatusFilterKeinSelektiert also reports true after a
                ' null assignment.
                Dim newValue As String = If(value, "")

                ' Work happens only on a real change, so the boolean setters that assign
                ' StatusFilter do not rebuild the filter or raise notifications again.
                If Not String.Equals(newValue, _StatusFilter) Then
                    _StatusFilter = newValue

                    ' The descriptor is replaced before any notification, so bindings that re-read
                    ' AnzahlRechnungen and the selection flags see the new filter already applied.
                    SetStatusFilter(newValue)

                    OnPropertyChanged(StatusFilterPropertyName)
                    OnPropertyChanged(AnzahlRechnungenPropertyName)
                    OnPropertyChanged(StatusFilterKeinSelektiertPropertyName)
                    OnPropertyChanged(StatusFilterUngeprüftSelektiertPropertyName)
                    OnPropertyChanged(StatusFilterGeprüftSelektiertPropertyName)
                    OnPropertyChanged(StatusFilterAbgelehntSelektiertPropertyName)
                End If
            End Set
        End Property

        Public Const StatusFilterAbgelehntSelektiertPropertyName As String = "StatusFilterAbgelehntSelektiert"
        Public Property StatusFilterAbgelehntSelektiert As Boolean
            Get
                Return String.Equals(StatusFilter, "abgelehnt")
            End Get
            Set(value As Boolean)
                ' False is ignored, so unchecking one option never clears the filter; the filter
                ' changes only when another option is set to true.
                If value Then
                    StatusFilter = "abgelehnt"
                End If
            End Set
        End Property

        Private _StatusFilterAuswahlListe As List(Of String)
        Public ReadOnly Property StatusFilterAuswahlListe As List(Of String)
            Get
                ' Built on first access and reused afterwards. Its entries match the literals that
                ' the boolean properties compare against.
                If IsNothing(_StatusFilterAuswahlListe) Then
                    _StatusFilterAuswahlListe = New List(Of String) From {
                        "abgelehnt",
                        "geprüft",
                        "ungeprüft"
                        }
                End If

                Return _StatusFilterAuswahlListe
            End Get
        End Property

        Public Const StatusFilterGeprüftSelektiertPropertyName As String = "StatusFilterGeprüftSelektiert"
        Public Property StatusFilterGeprüftSelektiert As Boolean
            Get
                Return String.Equals(StatusFilter, "geprüft")
            End Get
            Set(value As Boolean)
                If value Then
                    StatusFilter = "geprüft"
                End If
            End Set
        End Property

        Public Const StatusFilterKeinSelektiertPropertyName As String = "StatusFilterKeinSelektiert"
        Public Property StatusFilterKeinSelektiert As Boolean
            Get
                ' True only for the empty string; the StatusFilter setter never stores Nothing.
                Return String.Equals(StatusFilter, String.Empty)
            End Get
            Set(value As Boolean)
                If value Then
                    StatusFilter = String.Empty
                End If
            End Set
        End Property

        Public Const StatusFilterUngeprüftSelektiertPropertyName As String = "StatusFilterUngeprüftSelektiert"
        Public Property StatusFilterUngeprüftSelektiert As Boolean
            Get
                Return String.Equals(StatusFilter, "ungeprüft")
            End Get
            Set(value As Boolean)
                If value Then
                    StatusFilter = "ungeprüft"
                End If
            End Set
        End Property


#End Region


#Region "Events"
        Private Sub Evt_ItemsQCV_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                ' Changes to the view's item counts, for example after a new filter is applied,
                ' refresh the count text.
                Case "ItemCount", "TotalItemCount"
                    OnPropertyChanged(AnzahlRechnungenPropertyName)
            End Select
        End Sub

        Private Sub Evt_LieferantenBuchung_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Dim lieferantenBuchungViewModel As LieferantenBuchungViewModel


            Try
                Select Case e.PropertyName
                    ' A status change can move a booking into or out of the active filter, so the
                    ' count text is recomputed.
                    Case NameOf(LieferantenBuchung.StatusRechnung)
                        OnPropertyChanged(AnzahlRechnungenPropertyName)
                End Select

                ' The sender is the model, so this reference comparison maps it back to its
                ' wrapping view model by scanning Liste.
                lieferantenBuchungViewModel = Liste.FirstOrDefault(Function(lbvm) lbvm.Model Is sender)

                RaiseEvent LieferantenBuchungPropertyChanged(lieferantenBuchungViewModel, e)
            Catch ex As Exception
                ' Errors are shown in a dialog instead of propagating into the code that changed
                ' the model.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub Evt_Liste_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            Try
                If Not IsNothing(e.NewItems) Then
                    For Each newItem As LieferantenBuchungViewModel In e.NewItems
                        With newItem.Model
                            ' Removing before adding keeps a single subscription even if the same
                            ' item is added more than once.
                            RemoveHandler .PropertyChanged, AddressOf Evt_LieferantenBuchung_PropertyChanged
                            AddHandler .PropertyChanged, AddressOf Evt_LieferantenBuchung_PropertyChanged
                        End With
                    Next
                End If

                If Not IsNothing(e.OldItems) Then
                    For Each oldItem As LieferantenBuchungViewModel In e.OldItems
                        ' Removed items are unhooked so their later changes no longer reach this
                        ' list.
                        RemoveHandler oldItem.Model.PropertyChanged, AddressOf Evt_LieferantenBuchung_PropertyChanged
                    Next
                End If
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub
#End Region


#Region "Methoden"
        Public Sub New()
            MyBase.New()

            ' Runs after the base constructor, because QCV and Liste must already exist before
            ' they are subscribed to.
            With QCV
                AddHandler .PropertyChanged, AddressOf Evt_ItemsQCV_PropertyChanged
            End With

            With Liste
                AddHandler .CollectionChanged, AddressOf Evt_Liste_CollectionChanged
            End With
        End Sub

        Public Sub Clear()
            ' Handlers are detached through a snapshot before clearing, because a clear
            ' notification may not list the old items for Evt_Liste_CollectionChanged to unhook.
            Liste.ToList.ForEach(Sub(lb) RemoveHandler lb.Model.PropertyChanged, AddressOf Evt_LieferantenBuchung_PropertyChanged)

            Liste.Clear()
        End Sub

        Private Sub SetStatusFilter(pstrStatusFilter As String)
            ' At most one descriptor is active at any time; with an empty filter none remains, so
            ' all items pass.
            QCV.FilterDescriptors.Clear()

            If Not String.IsNullOrEmpty(pstrStatusFilter) Then
                ' Filters on the property path "Model.StatusRechnung" for equality with the chosen
                ' status text.
                QCV.FilterDescriptors.Add(New FilterDescriptor($"{NameOf(ViewModels.LieferantenBuchungViewModel.Model)}.{NameOf(LieferantenBuchung.StatusRechnung)}", FilterOperator.IsEqualTo, pstrStatusFilter))
            End If
        End Sub
#End Region

    End Class
End Namespace
