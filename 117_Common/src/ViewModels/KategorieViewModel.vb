' Carries one category's text and flag data as bindable properties. Each setter skips unchanged
' values and otherwise raises PropertyChanged with the matching name constant.
Option Strict On

Imports Common.VB.Classes
Namespace ViewModels
Public Class KategorieViewModel
    Inherits PropertyChangedBase

#Region "Konstanten"
    ''' <summary>
    ''' Each constant matches its property name exactly, because the setters pass it to
    ''' OnPropertyChanged for binding updates.
    ''' </summary>
    Public Const BezeichnungPropertyName As String = "Bezeichnung"
    Public Const CodexIDPropertyName As String = "CodexID"
    Public Const GUIDPropertyName As String = "GUID"
    Public Const IstInternPropertyName As String = "IstIntern"
    Public Const IstUnterkategoriePropertyName As String = "IstUnterkategorie"
    Public Const IstVorlagePropertyName As String = "IstVorlage"
#End Region

#Region "Membervariablen"
    ''' <summary>
    ''' String fields start as "" and flags as False, so a new instance reads as empty rather than
    ''' Nothing before any assignment.
    ''' </summary>
    Private _Bezeichnung As String = ""
    Private _CodexID As String = ""
    Private _GUID As String = ""
    Private _IstIntern As Boolean = False
    Private _IstUnterkategorie As Boolean = False
    Private _IstVorlage As Boolean = False
#End Region

#Region "Properties"
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' The comparison is ordinal, and Nothing differs from "", so assigning Nothing to a
            ' fresh instance still raises a notification. The same holds for CodexID and GUID.
            If String.Equals(value, _Bezeichnung) Then Exit Property

            _Bezeichnung = value
            OnPropertyChanged(BezeichnungPropertyName)
        End Set
    End Property

    Public Property CodexID As String
        Get
            Return _CodexID
        End Get
        Set(value As String)
            If String.Equals(value, _CodexID) Then Exit Property

            _CodexID = value
            OnPropertyChanged(CodexIDPropertyName)
        End Set
    End Property

    Public Property GUID As String
        Get
            Return _GUID
        End Get
        Set(value As String)
            ' The value is stored as plain text without any format check, so any string, including
            ' "", is accepted.
            If String.Equals(value, _GUID) Then Exit Property

            _GUID = value
            OnPropertyChanged(GUIDPropertyName)
        End Set
    End Property

    Public Property IstIntern As Boolean
        Get
            Return _IstIntern
        End Get
        Set(value As Boolean)

            If value = _IstIntern Then Exit Property

            _IstIntern = value
            OnPropertyChanged(IstInternPropertyName)
        End Set
    End Property

    Public Property IstUnterkategorie As Boolean
        Get
            Return _IstUnterkategorie
        End Get
        Set(value As Boolean)

            If value = _IstUnterkategorie Then Exit Property

            _IstUnterkategorie = value
            OnPropertyChanged(IstUnterkategoriePropertyName)
        End Set
    End Property

    Public Property IstVorlage As Boolean
        Get
            Return _IstVorlage
        End Get
        Set(value As Boolean)
            If value = _IstVorlage Then Exit Property

            _IstVorlage = value
            OnPropertyChanged(IstVorlagePropertyName)
        End Set
    End Property
#End Region

End Class
End Namespace
