' Holds the firm-level and global planner settings as two bindable properties. Each setter stores
' the new value and then raises PropertyChanged with the matching name constant, so bound views
' refresh.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Public Class Einstellungen
    Inherits PropertyChangedBase

    ''' <summary>
    ''' These constants keep the raised names equal to the property names, which bindings rely on.
    ''' </summary>
    Public Const FirmaPropertyName As String = "Firma"
    Public Const GlobalPropertyName As String = "Global"

    Private _Firma As XPlanerEinstellungen = Nothing

    Public Property Firma As XPlanerEinstellungen
        Get
            Return _Firma
        End Get
        Set(ByVal value As XPlanerEinstellungen)
            _Firma = value
            OnPropertyChanged(FirmaPropertyName)
        End Set
    End Property

    Private _Global As XPlanerGlobalEinstellungen = Nothing

    Public Property [Global] As XPlanerGlobalEinstellungen
        Get
            Return _Global
        End Get
        Set(ByVal value As XPlanerGlobalEinstellungen)
            _Global = value
            OnPropertyChanged(GlobalPropertyName)
        End Set
    End Property
End Class
