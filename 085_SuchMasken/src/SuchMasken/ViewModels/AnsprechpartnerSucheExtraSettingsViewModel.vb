' Holds a set of display and behaviour flags plus a height as bindable properties, and raises a
' change notification only when a value actually differs from the stored one. Only
' NotizenMehrzeilig goes to storage: LoadSettings reads it through the injected ISettings and
' SaveSettings writes it back, both under the storage key built in the constructor. The other
' flags and Height are kept in memory only. Callers construct the object first, then call
' LoadSettings to restore the flag and SaveSettings to keep it.
Imports Common.VB.Classes.Transactions
Imports Common.VB.Interfaces

Namespace SuchMasken.ViewModels
Public Class AnsprechpartnerSucheExtraSettingsViewModel
    Inherits Common.VB.Classes.PropertyChangedBase


#Region "Public Properties"

    Public Const AktKundePropertyName As String = "AktKunde"
    Private _AktKunde As Boolean = False
    Public Property AktKunde() As Boolean
        Get
            Return _AktKunde
        End Get
        Set(ByVal value As Boolean)
            ' The inequality guard stops redundant notifications, so bound views are not refreshed
            ' when the same value is assigned again; every setter below uses the same pattern.
            If value <> _AktKunde Then
                _AktKunde = value
                OnPropertyChanged(AktKundePropertyName)
            End If
        End Set
    End Property

    Public Const DisplayAktKundePropertyName As String = "DisplayAktKunde"
    ''' <summary>
    ''' Starts True, while AktKunde itself starts False.
    ''' </summary>
    Private _DisplayAktKunde As Boolean = True
    Public Property DisplayAktKunde() As Boolean
        Get
            Return _DisplayAktKunde
        End Get
        Set(ByVal value As Boolean)
            If value <> _DisplayAktKunde Then
                _DisplayAktKunde = value
                OnPropertyChanged(DisplayAktKundePropertyName)
            End If
        End Set
    End Property

    Public Const DisplayNotizenMehrzeiligPropertyName As String = "DisplayNotizenMehrzeilig"
    Private _DisplayNotizenMehrzeilig As Boolean = True
    Public Property DisplayNotizenMehrzeilig() As Boolean
        Get
            Return _DisplayNotizenMehrzeilig
        End Get
        Set(ByVal value As Boolean)
            If value <> _DisplayNotizenMehrzeilig Then
                _DisplayNotizenMehrzeilig = value
                OnPropertyChanged(DisplayNotizenMehrzeiligPropertyName)
            End If
        End Set
    End Property

    Public Const HeightPropertyName As String = "Height"
    ''' <summary>
    ''' No range is enforced, so zero or negative values are stored and announced like any other.
    ''' </summary>
    Private _Height As Integer = 0
    Public Property Height() As Integer
        Get
            Return _Height
        End Get
        Set(ByVal value As Integer)
            If value <> _Height Then
                _Height = value
                OnPropertyChanged(HeightPropertyName)
            End If
        End Set
    End Property

    Public Const IsAktKundeLockedPropertyName As String = "IsAktKundeLocked"
    Private _IsAktKundeLocked As Boolean = False
    Public Property IsAktKundeLocked() As Boolean
        Get
            Return _IsAktKundeLocked
        End Get
        Set(ByVal value As Boolean)
            If value <> _IsAktKundeLocked Then
                _IsAktKundeLocked = value
                OnPropertyChanged(IsAktKundeLockedPropertyName)
            End If
        End Set
    End Property


    Public Const NotizenMehrzeiligPropertyName As String = "NotizenMehrzeilig"
    Private _NotizenMehrzeilig As Boolean = False
    Public Property NotizenMehrzeilig() As Boolean
        Get
            Return _NotizenMehrzeilig
        End Get
        Set(ByVal value As Boolean)
            If value <> _NotizenMehrzeilig Then
                _NotizenMehrzeilig = value
                OnPropertyChanged(NotizenMehrzeiligPropertyName)
            End If
        End Set
    End Property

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

#End Region 'Properties

#Region "Constructor"

    Public Sub New(ByVal pSettings As ISettings, ByVal pstrStorageKey As String)
        MyBase.New

        _Settings = pSettings

        ' A non-empty key gets a fixed suffix, for example "Kunden" becomes
        ' "Kunden_AnsprechpartnerSucheExtraSettings"; Nothing or an empty string is passed on as
        ' String.Empty without a suffix.
        If Not String.IsNullOrEmpty(pstrStorageKey) Then
            _StorageKey = pstrStorageKey & "_AnsprechpartnerSucheExtraSettings"
        Else
            _StorageKey = String.Empty
        End If

    End Sub

#End Region

#Region "public methods"

    Public Sub LoadSettings()
        Dim objValue As Object = Nothing

        ' The setting is looked up by storage key and property name, and Boolean is passed as the
        ' expected type.
        objValue = Settings.ReadSetting(Me.StorageKey,
                                        AnsprechpartnerSucheExtraSettingsViewModel.NotizenMehrzeiligPropertyName,
                                        GetType(Boolean))
        ' When no value comes back, NotizenMehrzeilig keeps its current value, which is False on a
        ' fresh instance.
        If Not IsNothing(objValue) Then
            ' Assigning through the property rather than the field raises PropertyChanged when the
            ' loaded value differs.
            Me.NotizenMehrzeilig = CBool(objValue)
        End If
    End Sub

    Public Sub SaveSettings()
        Using scope As ITransactionScope = TransactionScopeFactory.CreateScope
            ' The same key and name pair used in LoadSettings is written here, so a saved value is
            ' found on the next load.
            Settings.WriteSetting(Me.StorageKey,
                                  AnsprechpartnerSucheExtraSettingsViewModel.NotizenMehrzeiligPropertyName,
                                  Me.NotizenMehrzeilig)
            ' Complete is reached only if WriteSetting returns without throwing; otherwise the
            ' scope is disposed uncompleted.
            scope.Complete()
        End Using
    End Sub

#End Region

End Class
End Namespace
