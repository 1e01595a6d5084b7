' Plain data holder for one copy step: the source and target positions and three flags for which
' value kinds were copied. MainWindowViewModel.CommandConfirm fills it, and
' KalkWerteKopierenXML.CreateXMLText serializes it. It raises no change notifications, and the
' setters store whatever list is assigned.
Imports ViewModels

Namespace Classes
Public Class VonNachListenKlasse

    Private _KopiereFremd As Boolean
    Public Property KopiereFremd As Boolean
        Get
            Return _KopiereFremd
        End Get
        Set(ByVal value As Boolean)
            _KopiereFremd = value
        End Set
    End Property

    Private _KopiereLohn As Boolean
    Public Property KopiereLohn As Boolean
        Get
            Return _KopiereLohn
        End Get
        Set(ByVal value As Boolean)
            _KopiereLohn = value
        End Set
    End Property

    ''' <summary>
    ''' CreateXMLText reads the project number from the first element of this list and of
    ''' PrjPosNachListe. Both lists therefore need at least one position when the entry is
    ''' serialized.
    ''' </summary>
    Private _PrjPosVonListe As List(Of ProjektPositionViewModel)
    Public Property PrjPosVonListe As List(Of ProjektPositionViewModel)
        Get
            Return _PrjPosVonListe
        End Get
        Set(ByVal value As List(Of ProjektPositionViewModel))
            _PrjPosVonListe = value
        End Set
    End Property

    Private _PrjPosNachListe As List(Of ProjektPositionViewModel)
    Public Property PrjPosNachListe As List(Of ProjektPositionViewModel)
        Get
            Return _PrjPosNachListe
        End Get
        Set(ByVal value As List(Of ProjektPositionViewModel))
            _PrjPosNachListe = value
        End Set
    End Property

    Private _KopiereMaterial As Boolean
    Public Property KopiereMaterial As Boolean
        Get
            Return _KopiereMaterial
        End Get
        Set(ByVal value As Boolean)
            _KopiereMaterial = value
        End Set
    End Property

End Class
End Namespace
