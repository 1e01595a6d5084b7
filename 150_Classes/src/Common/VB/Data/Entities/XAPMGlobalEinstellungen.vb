' Holds application-wide settings as properties that report their own changes, built on
' EinstellungenBase. Each property has a default that applies until a value is assigned. Every
' setter ignores an assignment equal to the current value. Otherwise it stores the value and calls
' OnPropertyChanged with the property's name constant, so whatever listens reacts only to real
' changes. No setter checks ranges, so zero or negative numbers are stored as given.
Namespace Common.VB.Data.Entities
#Disable Warning IDE1006 ' Namensstilregeln

'Einstellungen_Global       'Globale Einstellungen (settings.datx)
Public Class XAPMGlobalEinstellungen
    Inherits EinstellungenBase

    ''' <summary>
    ''' These strings must stay equal to the property names, because they are the names reported to
    ''' OnPropertyChanged.
    ''' </summary>
    Public Const Letzte_FirmaPropertyName As String = "Letzte_Firma"
    Public Const MainWindowFunktionsleistenBreitePropertyName As String = "MainWindowFunktionsleistenBreite"
    Public Const TerminPlanerAnsichtWochenPropertyName As String = "TerminPlanerAnsichtWochen"
    Public Const ArbAufAlleFristMonatePropertyName As String = "ArbAufAlleFristMonate"
    Public Const SymboleKarteGrossPropertyName As String = "SymboleKarteGross"

    ''' <summary>
    ''' Starts at 0 until a value is assigned. The setter accepts any Integer.
    ''' </summary>
    Private _Letzte_Firma As Integer = 0
    ''' <summary>
    ''' Letzte Programm-Einstellung, "_Firma""
    ''' </summary>
    Public Property Letzte_Firma As Integer
        Get
            Return _Letzte_Firma
        End Get
        Set(value As Integer)
            If value = _Letzte_Firma Then Return
            _Letzte_Firma = value
            OnPropertyChanged(Letzte_FirmaPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' The default is 530. This value and the defaults below (3, 6 and True) are what a new
    ''' instance reports before any assignment.
    ''' </summary>
    Private _MainWindowFunktionsleistenBreite As Integer = 530
    Public Property MainWindowFunktionsleistenBreite As Integer
        Get
            Return _MainWindowFunktionsleistenBreite
        End Get
        Set(value As Integer)
            If value = _MainWindowFunktionsleistenBreite Then Return
            _MainWindowFunktionsleistenBreite = value
            OnPropertyChanged(MainWindowFunktionsleistenBreitePropertyName)
        End Set
    End Property

    Private _TerminPlanerAnsichtWochen As Integer = 3
    Public Property TerminPlanerAnsichtWochen As Integer
        Get
            Return _TerminPlanerAnsichtWochen
        End Get
        Set(value As Integer)
            If value = _TerminPlanerAnsichtWochen Then Return
            _TerminPlanerAnsichtWochen = value
            OnPropertyChanged(TerminPlanerAnsichtWochenPropertyName)
        End Set
    End Property

    Private _ArbAufAlleFristMonate As Integer = 6
    Public Property ArbAufAlleFristMonate As Integer
        Get
            Return _ArbAufAlleFristMonate
        End Get
        Set(value As Integer)
            If value = _ArbAufAlleFristMonate Then Return
            _ArbAufAlleFristMonate = value
            OnPropertyChanged(ArbAufAlleFristMonatePropertyName)
        End Set
    End Property

    Private _SymboleKarteGross As Boolean = True
    Public Property SymboleKarteGross As Boolean
        Get
            Return _SymboleKarteGross
        End Get
        Set(value As Boolean)
            If value = _SymboleKarteGross Then Return
            _SymboleKarteGross = value
            OnPropertyChanged(SymboleKarteGrossPropertyName)
        End Set
    End Property

End Class
End Namespace
#Enable Warning IDE1006 ' Namensstilregeln
