' Holds two boolean options for an address search and raises a change notification only when a
' value actually changes. The constructor fixes the settings store and derives a storage key;
' LoadSettings reads NotizenMehrzeilig back under that key, and SaveSettings writes it inside a
' transaction scope.
Imports Common.VB.Classes.Transactions

Namespace SuchMasken.ViewModels
    Public Class AdressSucheExtraSettingsViewModel
        Inherits Common.VB.Classes.PropertyChangedBase

#Region "Constructors"
        ''' <summary>
        ''' Main Constructor
        ''' </summary>
        ''' <param name="pSettings">A <see cref="Common.VB.Interfaces.ISettings">Common.VB.Interfaces.ISettings</see> for UserSettings-Management</param>
        Public Sub New(ByVal pSettings As Common.VB.Interfaces.ISettings,
                       ByVal pstrStorageKey As String)
            Me._Settings = pSettings
            ' A prefix of "Kunden" gives the key "Kunden_AdressSucheExtraSettings"; a Nothing or
            ' empty prefix yields an empty key.
            Me._StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_AdressSucheExtraSettings", String.Empty)
        End Sub
#End Region 'Constructors

#Region "Properties"
        Public Const APSuchePropertyName As String = "APSuche"
        Private _APSuche As Boolean = False
        Public Property APSuche As Boolean
            Get
                Return _APSuche
            End Get
            Set(value As Boolean)
                ' Returning early on an equal value keeps bound views from receiving notifications
                ' when nothing changed.
                If (value = _APSuche) Then Return
                _APSuche = value
                OnPropertyChanged(APSuchePropertyName)
            End Set
        End Property
        Public Const NotizenMehrzeiligPropertyName As String = "NotizenMehrzeilig"
        Private _NotizenMehrzeilig As Boolean = False
        Public Property NotizenMehrzeilig As Boolean
            Get
                Return _NotizenMehrzeilig
            End Get
            Set(value As Boolean)
                If (value = _NotizenMehrzeilig) Then Return
                _NotizenMehrzeilig = value
                OnPropertyChanged(NotizenMehrzeiligPropertyName)
            End Set
        End Property
        Private _Settings As Common.VB.Interfaces.ISettings
        Public ReadOnly Property Settings As Common.VB.Interfaces.ISettings
            Get
                Return _Settings
            End Get
        End Property
        Private _StorageKey As String
        Public ReadOnly Property StorageKey As String
            Get
                Return _StorageKey
            End Get
        End Property
#End Region 'Properties

#Region "Methods"
        Public Sub LoadSettings()
            Dim layoutSetting As Object = Nothing
            ' The entry name is the same constant SaveSettings writes under, so a saved value is
            ' read back from the same entry.
            layoutSetting = Settings.ReadSetting(StorageKey, NotizenMehrzeiligPropertyName, GetType(Boolean))
            ' When no value comes back, the current value is kept, False by default.
            If Not IsNothing(layoutSetting) Then
                ' Assigning through the property rather than the field raises the change
                ' notification if the loaded value differs.
                NotizenMehrzeilig = CBool(layoutSetting)
            End If
        End Sub

        Public Sub SaveSettings()
            Using scope As ITransactionScope = TransactionScopeFactory.CreateScope
                Settings.WriteSetting(StorageKey, NotizenMehrzeiligPropertyName, NotizenMehrzeilig)
                ' Complete runs only after WriteSetting returns, so an exception leaves the Using
                ' block without completing the scope.
                scope.Complete()
            End Using
        End Sub
#End Region 'Methods

    End Class
End Namespace
