' Holds the full-text search flag for the document search and persists it under a storage key
' derived from the caller's key. LoadSettings reads the stored value into VolltextSuche.
' SaveSettings writes the current value back inside a transaction scope.
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Interfaces

Namespace SuchMasken.ViewModels
    Public Class DokumentSucheExtraSettingsViewModel
        Inherits PropertyChangedBase

#Region " Constants "

        Public Const VolltextSuchePropertyName As String = "VolltextSuche"

#End Region

#Region " Felder "

        Private _Settings As ISettings
        Private _StorageKey As String
        Private _VolltextSuche As Boolean = False

#End Region

#Region " Properties "

        Public ReadOnly Property Settings() As ISettings
            Get
                Return _Settings
            End Get
        End Property

        Public ReadOnly Property StorageKey() As String
            Get
                Return _StorageKey
            End Get
        End Property

        Public Property VolltextSuche() As Boolean
            Get
                Return _VolltextSuche
            End Get
            Set(value As Boolean)
                ' A notification is raised only when the value actually changes, so LoadSettings
                ' with an unchanged value stays silent.
                If value <> _VolltextSuche Then
                    _VolltextSuche = value

                    OnPropertyChanged(VolltextSuchePropertyName)
                End If
            End Set
        End Property

#End Region

#Region " Konstruktor "

        Public Sub New(pSettings As ISettings,
                       pstrStorageKey As String)
            MyBase.New()

            _Settings = pSettings
            ' "Main" becomes "Main_DokumentSucheExtraSettings". An empty or Nothing key is kept as
            ' String.Empty.
            _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_DokumentSucheExtraSettings", String.Empty)
        End Sub

#End Region

#Region " Methoden "

        Public Sub LoadSettings()
            Dim extraSetting As Object = Nothing

            extraSetting = Settings.ReadSetting(StorageKey, VolltextSuchePropertyName, GetType(Boolean))
            ' When nothing is stored, VolltextSuche keeps its current value, which is False on a
            ' new instance.
            If Not IsNothing(extraSetting) Then
                VolltextSuche = CBool(extraSetting)
            End If
        End Sub

        Public Sub SaveSettings()
            Using scope As ITransactionScope = TransactionScopeFactory.CreateScope
                Settings.WriteSetting(StorageKey, VolltextSuchePropertyName, VolltextSuche)

                ' Complete is reached only if WriteSetting returns without an exception. Disposal
                ' at End Using then ends the scope either way.
                scope.Complete()
            End Using
        End Sub

#End Region

    End Class
End Namespace
