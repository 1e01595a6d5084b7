' Holds the synchronisation check state for one project: a record number, two change timestamps
' from the last check, creation and edit stamps, a project number and a repair flag. Every
' property follows one pattern. The setter writes its backing field only when the new value counts
' as different, then calls OnPropertyChanged with that property's name constant, so listeners get
' one notification per accepted change. New instances start at 0, Nothing, "" and False, and no
' notification is raised for these defaults.
Namespace Common.VB.Data.Entities
''' <summary>
''' Sync check state for one project. Text setters turn null into "", trim, then compare; date
''' setters treat any Nothing as a change.
''' </summary>
Public Class TeltaLiaCloudProjektSynchroPrüfung
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' Setters use literal lengths; these constants must stay equal to them.
    ''' </summary>
    Public Const PrjNrMaxLen As Integer = 8

    Public Const ErstelltVonMaxLen As Integer = 100

    Public Const BearbeitetVonMaxLen As Integer = 100

    ''' <summary>
    ''' Each PropertyName constant holds exactly its property's name, so handlers can match the name
    ''' passed to OnPropertyChanged without literal strings.
    ''' </summary>
    Public Const RecordNrPropertyName = "RecordNr"
    Private _RecordNr As Integer = 0
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            ' Plain integer comparison: setting 0 on a new instance raises no event, while setting
            ' 5 raises one.
            If value <> _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    Public Const ÄnderungsdatumVelvelorLetztePrüfungPropertyName = "ÄnderungsdatumVelvelorLetztePrüfung"
    Private _ÄnderungsdatumVelvelorLetztePrüfung As Date? = Nothing
    Public Property ÄnderungsdatumVelvelorLetztePrüfung As Date?
        Get
            Return _ÄnderungsdatumVelvelorLetztePrüfung
        End Get
        Set(value As Date?)
            ' The two change dates are stored independently, and no ordering between them is
            ' checked.
            If Not (value = _ÄnderungsdatumVelvelorLetztePrüfung).GetValueOrDefault() Then
                _ÄnderungsdatumVelvelorLetztePrüfung = value
                OnPropertyChanged(ÄnderungsdatumVelvelorLetztePrüfungPropertyName)
            End If
        End Set
    End Property

    Public Const ÄnderungsdatumAppsLetztePrüfungPropertyName = "ÄnderungsdatumAppsLetztePrüfung"
    Private _ÄnderungsdatumAppsLetztePrüfung As Date? = Nothing
    Public Property ÄnderungsdatumAppsLetztePrüfung As Date?
        Get
            Return _ÄnderungsdatumAppsLetztePrüfung
        End Get
        Set(value As Date?)
            ' Lifted nullable equality returns Nothing when either side is Nothing, and
            ' GetValueOrDefault turns that into False, so the change branch runs. Two equal dates
            ' compare True and raise nothing, but Nothing over Nothing raises an event every time.
            If Not (value = _ÄnderungsdatumAppsLetztePrüfung).GetValueOrDefault() Then
                _ÄnderungsdatumAppsLetztePrüfung = value
                OnPropertyChanged(ÄnderungsdatumAppsLetztePrüfungPropertyName)
            End If
        End Set
    End Property

    Public Const ErstelltAmPropertyName = "ErstelltAm"
    Private _ErstelltAm As Date? = Nothing
    Public Property ErstelltAm As Date?
        Get
            Return _ErstelltAm
        End Get
        Set(value As Date?)
            ' Date equality compares full ticks, so a value that differs from the stored one only
            ' in its time of day still counts as a change.
            If Not (value = _ErstelltAm).GetValueOrDefault() Then
                _ErstelltAm = value
                OnPropertyChanged(ErstelltAmPropertyName)
            End If
        End Set
    End Property

    Public Const ErstelltVonPropertyName = "ErstelltVon"
    Private _ErstelltVon As String = ""
    Public Property ErstelltVon As String
        Get
            Return _ErstelltVon
        End Get
        Set(value As String)
            ' 100 equals ErstelltVonMaxLen; a longer value whose first 100 characters match raises
            ' no event.
            Dim e As String = Left(If(value, ""), 100)
            ' String.Equals on two strings is ordinal and case-sensitive, so "abc" assigned over
            ' "ABC" is stored and raises an event.
            If Not String.Equals(e, _ErstelltVon) Then
                _ErstelltVon = e
                OnPropertyChanged(ErstelltVonPropertyName)
            End If
        End Set
    End Property

    Public Const BearbeitetAmPropertyName = "BearbeitetAm"
    Private _BearbeitetAm As Date? = Nothing
    Public Property BearbeitetAm As Date?
        Get
            Return _BearbeitetAm
        End Get
        Set(value As Date?)
            ' Same lifted comparison as the other date setters: the event fires again for each
            ' repeated Nothing.
            If Not (value = _BearbeitetAm).GetValueOrDefault() Then
                _BearbeitetAm = value
                OnPropertyChanged(BearbeitetAmPropertyName)
            End If
        End Set
    End Property

    Public Const BearbeitetVonPropertyName = "BearbeitetVon"
    Private _BearbeitetVon As String = ""
    Public Property BearbeitetVon As String
        Get
            Return _BearbeitetVon
        End Get
        Set(value As String)
            ' 100 equals BearbeitetVonMaxLen, with the same trim-then-compare rule.
            Dim e As String = Left(If(value, ""), 100)
            ' Nothing assigned over the initial "" becomes "" and compares equal, so no event is
            ' raised.
            If Not String.Equals(e, _BearbeitetVon) Then
                _BearbeitetVon = e
                OnPropertyChanged(BearbeitetVonPropertyName)
            End If
        End Set
    End Property

    Public Const PrjNrPropertyName = "PrjNr"
    Private _PrjNr As String = ""
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            ' Trimmed to 8 characters: "123456789" is stored as "12345678", and assigning it over
            ' "12345678" raises no event.
            Dim e As String = Left(If(value, ""), 8)
            ' Comparison happens after truncation, so only the first 8 characters decide whether
            ' PrjNr changed.
            If Not String.Equals(e, _PrjNr) Then
                _PrjNr = e
                OnPropertyChanged(PrjNrPropertyName)
            End If
        End Set
    End Property

    Public Const ReparaturPropertyName = "Reparatur"
    ''' <summary>
    ''' Starts False on a new instance.
    ''' </summary>
    Private _Reparatur As Boolean = False
    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            ' Only a real flip between False and True raises the event.
            If value <> _Reparatur Then
                _Reparatur = value
                OnPropertyChanged(ReparaturPropertyName)
            End If
        End Set
    End Property

End Class
End Namespace
