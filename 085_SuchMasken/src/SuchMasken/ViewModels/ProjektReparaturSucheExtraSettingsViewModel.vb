' Holds the option flags of a search view as bindable properties, each raising a change
' notification only when its value differs from the stored field. The constructor takes an
' ISettings store and builds a key of its own from the caller's key. LoadSettings applies stored
' values for AdressenMehrzeilig and NotizenMehrzeilig over the field defaults. SaveSettings writes
' both values back under that same key inside one transaction scope. The store must be given at
' construction, because neither method checks it before use.
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Interfaces

Namespace SuchMasken.ViewModels

    ''' <summary>
    ''' Only AdressenMehrzeilig and NotizenMehrzeilig are persisted. The other flags start from
    ''' their field defaults in every new instance.
    ''' </summary>
    Public Class ProjektReparaturSucheExtraSettingsViewModel
        Inherits PropertyChangedBase

        ''' <summary>
        ''' Each constant is both the name raised by its setter and, for the two stored flags, the
        ''' setting name read and written under StorageKey. Renaming a constant therefore also
        ''' changes which stored value is found.
        ''' </summary>
        Public Const AdressenMehrzeiligPropertyName = "AdressenMehrzeilig"
        Public Const AktKundePropertyName = "AktKunde"
        Public Const DisplayAktKundePropertyName = "DisplayAktKunde"
        Public Const DisplayNotizenMehrzeiligPropertyName = "DisplayNotizenMehrzeilig"
        Public Const IsAktKundeLockedPropertyName = "IsAktKundeLocked"
        Public Const NotizenMehrzeiligPropertyName = "NotizenMehrzeilig"
        Public Const PosBezSuchePropertyName = "PosBezSuche"

        Private _AdressenMehrzeilig As Boolean = False
        Private _AktKunde As Boolean = False
        ''' <summary>
        ''' _DisplayAktKunde is the only flag that starts True. Every other flag starts False, and
        ''' _DisplayNotizenMehrzeilig gets that value from the Boolean default.
        ''' </summary>
        Private _DisplayAktKunde As Boolean = True
        Private _DisplayNotizenMehrzeilig As Boolean
        Private _IsAktKundeLocked As Boolean = False
        Private _NotizenMehrzeilig As Boolean = False
        Private _PosBezSuche As Boolean = False
        ''' <summary>
        ''' Assigned only in the constructor and exposed read-only, so both methods always use the
        ''' store passed there.
        ''' </summary>
        Private _Settings As ISettings
        ''' <summary>
        ''' Holds the derived key, never the caller's raw key, so these values sit under a name of
        ''' their own within the store.
        ''' </summary>
        Private _StorageKey As String

#Region "Properties"

        Public Property AdressenMehrzeilig As Boolean
            Set
                ' Every setter uses this guard. When LoadSettings reads back the value already
                ' held, no change event is raised.
                If Value <> _AdressenMehrzeilig Then
                    _AdressenMehrzeilig = Value

                    OnPropertyChanged(AdressenMehrzeiligPropertyName)
                End If
            End Set
            Get
                Return _AdressenMehrzeilig
            End Get
        End Property

        Public Property AktKunde As Boolean
            Set
                If Value <> _AktKunde Then
                    _AktKunde = Value

                    OnPropertyChanged(AktKundePropertyName)
                End If
            End Set
            Get
                Return _AktKunde
            End Get
        End Property

        Public Property DisplayAktKunde As Boolean
            Set
                If Value <> _DisplayAktKunde Then
                    _DisplayAktKunde = Value

                    OnPropertyChanged(DisplayAktKundePropertyName)
                End If
            End Set
            Get
                Return _DisplayAktKunde
            End Get
        End Property

        Public Property DisplayNotizenMehrzeilig As Boolean
            Set
                If Value <> _DisplayNotizenMehrzeilig Then
                    _DisplayNotizenMehrzeilig = Value

                    OnPropertyChanged(DisplayNotizenMehrzeiligPropertyName)
                End If
            End Set
            Get
                Return _DisplayNotizenMehrzeilig
            End Get
        End Property

        Public Property IsAktKundeLocked As Boolean
            Set
                If Value <> _IsAktKundeLocked Then
                    _IsAktKundeLocked = Value

                    OnPropertyChanged(IsAktKundeLockedPropertyName)
                End If
            End Set
            Get
                Return _IsAktKundeLocked
            End Get
        End Property

        Public Property NotizenMehrzeilig As Boolean
            Set
                If Value <> _NotizenMehrzeilig Then
                    _NotizenMehrzeilig = Value

                    OnPropertyChanged(NotizenMehrzeiligPropertyName)
                End If
            End Set
            Get
                Return _NotizenMehrzeilig
            End Get
        End Property

        Public Property PosBezSuche As Boolean
            Set
                If Value <> _PosBezSuche Then
                    _PosBezSuche = Value

                    OnPropertyChanged(PosBezSuchePropertyName)
                End If
            End Set
            Get
                Return _PosBezSuche
            End Get
        End Property

        Public ReadOnly Property Settings As ISettings
            Get
                Return _Settings
            End Get
        End Property

        Public ReadOnly Property StorageKey As String
            Get
                Return _StorageKey
            End Get
        End Property

#End Region

#Region "Konstruktor(en)"

        ''' <summary>
        ''' pSettings is stored without any check, so a Nothing store is accepted here and only
        ''' shows up when a method calls it.
        ''' </summary>
        Public Sub New(ByVal pSettings As ISettings, ByVal pstrStorageKey As String)
            _Settings = pSettings
            ' For example, "Main" becomes "Main_ProjektReparaturSucheExtraSettings". A null or
            ' empty key stays empty.
            _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey),
                             pstrStorageKey & "_ProjektReparaturSucheExtraSettings",
                             String.Empty)
        End Sub

#End Region

#Region "Method(s)"

        ''' <summary>
        ''' Settings must be set; a null Settings throws here. A Nothing result leaves the current
        ''' value and raises no change.
        ''' </summary>
        Public Sub LoadSettings()
            ' The same variable is reused for both reads, and each result is checked for Nothing
            ' before it is converted.
            Dim objTempValue As Object = Nothing

            ' The Object result is turned into the flag by CBool. Assigning through the property,
            ' not the field, notifies bound views when the loaded value differs.
            objTempValue = Settings.ReadSetting(StorageKey, AdressenMehrzeiligPropertyName, GetType(Boolean))
            If Not IsNothing(objTempValue) Then AdressenMehrzeilig = CBool(objTempValue)

            ' This read does not depend on the first one, so a missing entry for
            ' AdressenMehrzeilig does not stop NotizenMehrzeilig from loading.
            objTempValue = Settings.ReadSetting(StorageKey, NotizenMehrzeiligPropertyName, GetType(Boolean))
            If Not IsNothing(objTempValue) Then NotizenMehrzeilig = CBool(objTempValue)
        End Sub

        ''' <summary>
        ''' Writes both flags whether or not they changed since LoadSettings. The display and lock
        ''' flags, AktKunde and PosBezSuche are never written.
        ''' </summary>
        Public Sub SaveSettings()
            ' Both values are written in one scope. If a write throws, Complete is not reached and
            ' neither value is committed.
            Using objTRC = TransactionScopeFactory.CreateScope()
                Settings.WriteSetting(StorageKey, AdressenMehrzeiligPropertyName, AdressenMehrzeilig)
                Settings.WriteSetting(StorageKey, NotizenMehrzeiligPropertyName, NotizenMehrzeilig)

                ' Must stay after both writes, so it is reached only when both calls returned
                ' without throwing.
                objTRC.Complete()
            End Using
        End Sub

#End Region

    End Class

End Namespace
