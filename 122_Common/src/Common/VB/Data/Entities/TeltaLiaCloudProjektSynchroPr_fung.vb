' Holds the state of one per-project synchronisation check: who created and last edited it and
' when, a project number, a repair flag and the dates of the last check. Every setter normalises
' its input, compares it with the stored field and, only on a difference, stores it and passes its
' name constant to OnPropertyChanged. After any set, a string property holds text and never
' Nothing. All four date properties follow the same Nothing rule, so clearing an already empty
' date still notifies.
Namespace Common.VB.Data.Entities
Public Class TeltaLiaCloudProjektSynchroPrüfung
    Inherits Common.VB.Classes.PropertyChangedBase

    Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
    Public Const BearbeitetVonMaxLen As Integer = 100
    Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
    Public Const ErstelltAmPropertyName As String = "ErstelltAm"
    Public Const ErstelltVonMaxLen As Integer = 100
    Public Const ErstelltVonPropertyName As String = "ErstelltVon"
    ''' <summary>
    ''' PrjNrMaxLen equals the literal 8 in the PrjNr setter, so project numbers are cut far shorter
    ''' than the 100-character name fields.
    ''' </summary>
    Public Const PrjNrMaxLen As Integer = 8
    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const ReparaturPropertyName As String = "Reparatur"
    Public Const ÄnderungsdatumAppsLetztePrüfungPropertyName As String = "ÄnderungsdatumAppsLetztePrüfung"
    Public Const ÄnderungsdatumVelvelorLetztePrüfungPropertyName As String = "ÄnderungsdatumVelvelorLetztePrüfung"

    Private _BearbeitetAm? As Date = Nothing
    Public Property BearbeitetAm As Date?
        Get
            Return _BearbeitetAm
        End Get
        Set(value As Date?)
            ' A comparison involving Nothing yields Nothing, which GetValueOrDefault maps to
            ' False. Any assignment where either the new or the stored date is Nothing therefore
            ' counts as a change, and only equal non-Nothing dates are ignored.
            If Not (value = _BearbeitetAm).GetValueOrDefault() Then
                _BearbeitetAm = value
                OnPropertyChanged(BearbeitetAmPropertyName)
            End If
        End Set
    End Property

    Private _BearbeitetVon As String = ""
    Public Property BearbeitetVon As String
        Get
            Return _BearbeitetVon
        End Get
        Set(value As String)
            ' Nothing is stored as "" and text longer than 100 characters keeps only its first
            ' 100. Later comparisons run against this cut value, not the caller's original.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 100)
            If Not String.Equals(val, _BearbeitetVon) Then
                _BearbeitetVon = val
                OnPropertyChanged(BearbeitetVonPropertyName)
            End If
        End Set
    End Property

    Private _ErstelltAm? As Date = Nothing
    Public Property ErstelltAm As Date?
        Get
            Return _ErstelltAm
        End Get
        Set(value As Date?)
            ' This has the same rule as BearbeitetAm: assigning Nothing to an empty ErstelltAm
            ' notifies again on each call.
            If Not (value = _ErstelltAm).GetValueOrDefault() Then
                _ErstelltAm = value
                OnPropertyChanged(ErstelltAmPropertyName)
            End If
        End Set
    End Property

    Private _ErstelltVon As String = ""
    Public Property ErstelltVon As String
        Get
            Return _ErstelltVon
        End Get
        Set(value As String)
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 100)
            If Not String.Equals(val, _ErstelltVon) Then
                _ErstelltVon = val
                OnPropertyChanged(ErstelltVonPropertyName)
            End If
        End Set
    End Property

    Private _PrjNr As String = ""
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            ' For example, "ABCDEFGHIJ" is stored as "ABCDEFGH" and "P-12" stays whole. Setting
            ' "ABCDEFGHXY" afterwards cuts to the same eight characters and sends no notification.
            Dim val As String = Microsoft.VisualBasic.Left(If(value, ""), 8)
            If Not String.Equals(val, _PrjNr) Then
                _PrjNr = val
                OnPropertyChanged(PrjNrPropertyName)
            End If
        End Set
    End Property

    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value <> _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    Private _Reparatur As Boolean = False
    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            ' The flag notifies only when it flips, so setting True twice raises one notification.
            If value <> _Reparatur Then
                _Reparatur = value
                OnPropertyChanged(ReparaturPropertyName)
            End If
        End Set
    End Property

    Private _ÄnderungsdatumAppsLetztePrüfung? As Date = Nothing
    Public Property ÄnderungsdatumAppsLetztePrüfung As Date?
        Get
            Return _ÄnderungsdatumAppsLetztePrüfung
        End Get
        Set(value As Date?)
            ' Same Nothing handling as the other dates. This date and the Velvelor date are set
            ' independently, and nothing here compares them.
            If Not (value = _ÄnderungsdatumAppsLetztePrüfung).GetValueOrDefault() Then
                _ÄnderungsdatumAppsLetztePrüfung = value
                OnPropertyChanged(ÄnderungsdatumAppsLetztePrüfungPropertyName)
            End If
        End Set
    End Property

    Private _ÄnderungsdatumVelvelorLetztePrüfung? As Date = Nothing
    Public Property ÄnderungsdatumVelvelorLetztePrüfung As Date?
        Get
            Return _ÄnderungsdatumVelvelorLetztePrüfung
        End Get
        Set(value As Date?)
            ' Nothing is the initial value here, so the first assignment of any date always
            ' notifies.
            If Not (value = _ÄnderungsdatumVelvelorLetztePrüfung).GetValueOrDefault() Then
                _ÄnderungsdatumVelvelorLetztePrüfung = value
                OnPropertyChanged(ÄnderungsdatumVelvelorLetztePrüfungPropertyName)
            End If
        End Set
    End Property

End Class

End Namespace
