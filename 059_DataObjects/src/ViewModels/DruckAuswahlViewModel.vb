' Holds the state of a print selection: two lists of construction diary entries, a device list
' string, report files and the settings passed in. Both collections are created lazily. The
' constructor reads them so they exist, then subscribes to their CollectionChanged events, so that
' each add, remove or clear raises PropertyChanged for the matching "Leer" flag. Because none of
' the collection properties has a setter, the subscribed instances are never replaced and the
' flags stay in step.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Common.VB.Classes.Reporting
Imports DataObjects

Namespace ViewModels
    Public Class DruckAuswahlViewModel
        Inherits Common.VB.Classes.PropertyChangedBase

        Private _BautagebücherTagesplanung As ObservableCollection(Of DataObjectBautagebuchAuswahl)
        Private _BautagebücherÜbersicht As ObservableCollection(Of DataObjectBautagebuchAuswahl)
        Private _DokuAppDeviceList As String = ""

        Private _DruckListen As ReportFilesViewModel
        Private _Einstellungen As Einstellungen

        ''' <summary>
        ''' These strings are passed to OnPropertyChanged, so each must equal its property's name
        ''' exactly. If they differ, bindings to the property are not refreshed.
        ''' </summary>
        Public Const BautagebücherTagesplanungLeerPropertyName As String = "BautagebücherTagesplanungLeer"
        Public Const BautagebücherÜbersichtLeerPropertyName As String = "BautagebücherÜbersichtLeer"
        Public Const DokuAppDeviceListPropertyName As String = "DokuAppDeviceList"
        Public Const DruckListenPropertyName As String = "DruckListen"
        Public Const EinstellungenPropertyName As String = "Einstellungen"

#Region "Properties"

        ''' <summary>
        ''' Created on first read. The constructor's AddHandler is that first read, which ties the
        ''' handler to this one instance.
        ''' </summary>
        Public ReadOnly Property BautagebücherTagesplanung As ObservableCollection(Of DataObjectBautagebuchAuswahl)
            Get
                If IsNothing(_BautagebücherTagesplanung) Then
                    _BautagebücherTagesplanung = New ObservableCollection(Of DataObjectBautagebuchAuswahl)
                End If

                Return _BautagebücherTagesplanung
            End Get
        End Property

        ''' <summary>
        ''' Has no backing field and raises no event itself. It is refreshed only through
        ''' Evt_BautagebücherTagesplanung_CollectionChanged.
        ''' </summary>
        Public ReadOnly Property BautagebücherTagesplanungLeer As Boolean
            Get
                Return BautagebücherTagesplanung.Count = 0
            End Get
        End Property

        Public ReadOnly Property BautagebücherÜbersicht As ObservableCollection(Of DataObjectBautagebuchAuswahl)
            Get
                If IsNothing(_BautagebücherÜbersicht) Then
                    _BautagebücherÜbersicht = New ObservableCollection(Of DataObjectBautagebuchAuswahl)
                End If

                Return _BautagebücherÜbersicht
            End Get
        End Property

        Public ReadOnly Property BautagebücherÜbersichtLeer As Boolean
            Get
                Return BautagebücherÜbersicht.Count = 0
            End Get
        End Property

        Public Property DokuAppDeviceList As String
            Get
                Return _DokuAppDeviceList
            End Get
            Set(value As String)
                ' Normalising Nothing to "" means the getter never returns Nothing. For example,
                ' setting Nothing while the value is already "" compares equal and raises no
                ' event.
                If value Is Nothing Then value = ""
                If Not String.Equals(value, _DokuAppDeviceList) Then
                    _DokuAppDeviceList = value
                    OnPropertyChanged(DokuAppDeviceListPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Created on first read and never replaced, so no change notification is needed for it.
        ''' </summary>
        Public ReadOnly Property DruckListen As ReportFilesViewModel
            Get
                If IsNothing(_DruckListen) Then
                    _DruckListen = New ReportFilesViewModel
                End If

                Return _DruckListen
            End Get
        End Property

        ''' <summary>
        ''' Set only by the constructor, with whatever object was passed in, including Nothing.
        ''' </summary>
        Public ReadOnly Property Einstellungen As Einstellungen
            Get
                Return _Einstellungen
            End Get
        End Property

#End Region

#Region "Eventhandler"

        ''' <summary>
        ''' Raised for every change kind, including Reset from Clear. Bindings then re-read the
        ''' flag, which recomputes Count = 0.
        ''' </summary>
        Private Sub Evt_BautagebücherTagesplanung_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            OnPropertyChanged(BautagebücherTagesplanungLeerPropertyName)
        End Sub

        Private Sub Evt_BautagebücherÜbersicht_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            OnPropertyChanged(BautagebücherÜbersichtLeerPropertyName)
        End Sub

#End Region

        Public Sub New(pEinstellungen As Einstellungen)
            MyBase.New()

            ' Reading the two collection properties here creates them before AddHandler runs, so
            ' the handlers are attached from the start.
            _Einstellungen = pEinstellungen
            AddHandler BautagebücherTagesplanung.CollectionChanged, AddressOf Evt_BautagebücherTagesplanung_CollectionChanged
            AddHandler BautagebücherÜbersicht.CollectionChanged, AddressOf Evt_BautagebücherÜbersicht_CollectionChanged

        End Sub

    End Class

End Namespace
