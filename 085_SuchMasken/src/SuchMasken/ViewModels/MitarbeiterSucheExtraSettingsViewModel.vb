' Keeps the option flags of the employee search's extra settings and persists one of them through
' an injected ISettings store. The constructor fixes the storage key. LoadSettings reads the
' multiline address-notes flag back, and SaveSettings writes it inside a transaction scope.
' AusgetreteneMitarbeiter is bindable but is neither loaded nor saved here.
Imports Common.VB.Classes
Imports Common.VB.Interfaces

Namespace SuchMasken.ViewModels
Public Class MitarbeiterSucheExtraSettingsViewModel
    Inherits PropertyChangedBase


#Region "Properties"

#Region "Binding-Properties"


    Public Const AusgetreteneMitarbeiterPropertyName As String = "AusgetreteneMitarbeiter"
    Private _AusgetreteneMitarbeiter As Boolean = False

    Public Property AusgetreteneMitarbeiter() As Boolean
        Get
            Return _AusgetreteneMitarbeiter
        End Get
        Set(value As Boolean)
            If Not value = _AusgetreteneMitarbeiter Then
                _AusgetreteneMitarbeiter = value
                OnPropertyChanged(AusgetreteneMitarbeiterPropertyName)
            End If
        End Set
    End Property

#Region "Adresse"
    Public Const NotizenAdresseMehrzeiligPropertyName As String = "NotizenAdresseMehrzeilig"
    Private _NotizenAdresseMehrzeilig As Boolean = False

    Public Property NotizenAdresseMehrzeilig() As Boolean
        Get
            Return _NotizenAdresseMehrzeilig
        End Get
        Set(value As Boolean)
            If Not value = _NotizenAdresseMehrzeilig Then
                _NotizenAdresseMehrzeilig = value
                OnPropertyChanged(NotizenAdresseMehrzeiligPropertyName)
            End If
        End Set
    End Property
#End Region

#End Region

    Private _Settings As ISettings
    Public ReadOnly Property Settings() As ISettings
        Get
            Return _Settings
        End Get
    End Property

    Private _StorageKey As String

    Public ReadOnly Property StorageKey() As String
        Get
            Return _StorageKey
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' pSettings is used unchecked by LoadSettings and SaveSettings, so it must not be Nothing
    ''' before either is called.
    ''' </summary>
    Public Sub New(pSettings As ISettings, pstrStorageKey As String)
        _Settings = pSettings
        ' A caller key such as Suche gives Suche_MitarbeiterSucheExtraSettings; a null or empty
        ' key gives an empty key instead of the bare suffix.
        _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_MitarbeiterSucheExtraSettings", String.Empty)
    End Sub

#End Region

#Region "Methods"

#Region "Settings"

    Public Sub LoadSettings()

        Dim objAdresseMehrzeilig = Settings.ReadSetting(StorageKey, NotizenAdresseMehrzeiligPropertyName, GetType(Boolean))
        ' A Nothing result leaves the flag at its current value, which is False unless it was set
        ' earlier; assigning through the property notifies bindings only if the value differs.
        If Not IsNothing(objAdresseMehrzeilig) Then
            NotizenAdresseMehrzeilig = CType(objAdresseMehrzeilig, Boolean)
        End If

    End Sub

    Public Sub SaveSettings()
        ' Complete runs only after WriteSetting returns, so an exception skips it before the Using
        ' block disposes the scope.
        Using scope = Transactions.TransactionScopeFactory.CreateScope
            Settings.WriteSetting(StorageKey, NotizenAdresseMehrzeiligPropertyName, NotizenAdresseMehrzeilig)

            scope.Complete()
        End Using
    End Sub

#End Region

#End Region

End Class
End Namespace
