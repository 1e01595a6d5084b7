' Holds settings for a project synchronisation check on top of EinstellungenBase: the time of the
' last check, a number of days, and an in-progress flag. Each setter stores its backing field and
' calls OnPropertyChanged only when it receives a different value.
#Region "Imports"

Imports Common.VB.Data.Entities
#End Region

Namespace Common.VB.Data.Entities
Public Class TeltaLiaCloudEinstellungen
    Inherits EinstellungenBase

    Public Const LetzteProjektSynchroPrüfungPropertyName = "LetzteProjektSynchroPrüfung"
    Private _LetzteProjektSynchroPrüfung As Date? = Nothing
    Public Property LetzteProjektSynchroPrüfung As Date?
        Get
            Return _LetzteProjektSynchroPrüfung
        End Get
        Set(value As Date?)
            ' If either date is Nothing, the nullable comparison makes the update and notification
            ' run, even when both are Nothing.
            If Not (value = _LetzteProjektSynchroPrüfung).GetValueOrDefault() Then
                _LetzteProjektSynchroPrüfung = value
                OnPropertyChanged(LetzteProjektSynchroPrüfungPropertyName)
            End If
        End Set
    End Property

    Public Const ProjektSynchroDeaktivierenNachTagenPropertyName = "ProjektSynchroDeaktivierenNachTagen"
    ''' <summary>
    ''' This field has no initializer, so the day count starts at 0. The setter accepts any Integer,
    ''' negative values included.
    ''' </summary>
    Private _ProjektSynchroDeaktivierenNachTagen As Integer
    Public Property ProjektSynchroDeaktivierenNachTagen As Integer
        Get
            Return _ProjektSynchroDeaktivierenNachTagen
        End Get
        Set(value As Integer)
            If value <> _ProjektSynchroDeaktivierenNachTagen Then
                _ProjektSynchroDeaktivierenNachTagen = value
                OnPropertyChanged(ProjektSynchroDeaktivierenNachTagenPropertyName)
            End If
        End Set
    End Property

    Public Const ProjektSynchroPrüfungInProgressPropertyName = "ProjektSynchroPrüfungInProgress"
    ''' <summary>
    ''' The flag starts False. Setting it to its current value raises no notification.
    ''' </summary>
    Private _ProjektSynchroPrüfungInProgress As Boolean
    Public Property ProjektSynchroPrüfungInProgress As Boolean
        Get
            Return _ProjektSynchroPrüfungInProgress
        End Get
        Set(value As Boolean)
            If value <> _ProjektSynchroPrüfungInProgress Then
                _ProjektSynchroPrüfungInProgress = value
                OnPropertyChanged(ProjektSynchroPrüfungInProgressPropertyName)
            End If
        End Set
    End Property

End Class
End Namespace
