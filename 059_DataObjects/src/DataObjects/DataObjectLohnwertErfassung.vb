' Holds one booking record (date, project, come and go times, total hours and the hours split over
' DataObjectLohnart entries) and keeps those values consistent with each other. Simple setters
' only flag Changed when Settings.RegisterChanges is on. The hour and time setters cascade:
' StundenGesamt and StundenGesamtHHMM update each other, recompute the go time for app imports,
' and rebalance the split through CheckStdGesamtMitLohnarten. Replacing a come or go time runs
' TimeDialog, which checks the pair and lets the user accept the new duration or shift the other
' time. _IgnoreChanges stops the dialog from reopening while TimeDialog writes its own result
' back.
Imports System.ComponentModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging

Namespace DataObjects
''' <summary>
''' PropertyChanged is raised only through sendPropertyChanged, which covers the derived values
''' (MinusStd, StundenGesamt, StundenGesamtHHMM, ZeitGeht, LohnartenInfo and, after a dialog
''' correction, ZeitKommt); the other setters only flag Changed.
''' </summary>
Public Class DataObjectLohnwertErfassung
    Implements INotifyPropertyChanged

#Region "ClsVars"
    ''' <summary>
    ''' set in TimeDialog
    ''' if one value is changed
    ''' </summary>
    ''' <remarks></remarks>
    Private _IgnoreChanges As Boolean = False
#End Region

#Region " Events "
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region


#Region " Properties "



    Private _PrjList As List(Of String)
    'LohnartenInfo - wegen NOtifier
    Private _LohnartenInfo As String


    ''' <summary>
    ''' Dirty flag, set by every NotifyPropertyChanged call and when CheckStdGesamtMitLohnarten
    ''' moves the total onto the single booked Lohnart; nothing in this class resets it.
    ''' </summary>
    Public Property Changed As Boolean


    Public Property Datum As Date
        Get
            Return _Datum
        End Get
        Set(value As Date)
            _Datum = value
            ' Only flags Changed, and only when Settings.RegisterChanges is on; no event is
            ' raised, the same pattern as the other simple setters below.
            If Settings.RegisterChanges Then NotifyPropertyChanged("Datum")
        End Set
    End Property
    Private _Datum As Date

    Public Property GUID As String

    Public Property ImpoZeitApp As Boolean

    ''' <summary>
    ''' Reparatur entspricht CheckIsBlocked aus Datenbank
    ''' </summary>
    ''' <value>True OR False</value>
    ''' <returns>Value as Bool</returns> 
    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            _Reparatur = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("Reparatur")
        End Set
    End Property
    Private _Reparatur As Boolean


    Public Property ListIndexMitarbeiter As Integer
        Get
            Return _ListIndexMitarbeiter
        End Get
        Set(value As Integer)
            _ListIndexMitarbeiter = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("ListIndexMitarbeiter")
        End Set
    End Property
    Private _ListIndexMitarbeiter As Integer

    Public Property ListIndexPrjTyp As Integer
        Get
            Return _ListIndexPrjTyp
        End Get
        Set(value As Integer)
            _ListIndexPrjTyp = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("ListIndexPrjTyp")
        End Set
    End Property
    Private _ListIndexPrjTyp As Integer


    Public Property ListIndexProjekt As Integer
        Get
            Return _ListIndexProjekt
        End Get
        Set(value As Integer)
            ' With this PrjNr the stored index is -1 whatever value is passed, so PrjNr must be
            ' assigned before ListIndexProjekt for the override to apply.
            If PrjNr = "99999999" Then
                _ListIndexProjekt = -1
            Else
                _ListIndexProjekt = value
            End If

            If Settings.RegisterChanges Then NotifyPropertyChanged("ListIndexProjekt")

        End Set
    End Property
    Private _ListIndexProjekt As Integer

    ''' <summary>
    ''' Normally rebuilt by CheckStdGesamtMitLohnarten, which also raises its change event; this
    ''' setter neither flags Changed nor notifies.
    ''' </summary>
    Public Property LohnartenInfo As String
        Get
            Return _LohnartenInfo
        End Get
        Set(value As String)
            _LohnartenInfo = value
        End Set
    End Property

    Public Property MA_Nummer As String
        Get
            Return _MA_Nummer
        End Get
        Set(value As String)
            _MA_Nummer = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("MA_Nummer")

        End Set
    End Property
    Private _MA_Nummer As String

    ''' <summary>
    ''' Holds "-" for a negative total and an empty string otherwise; the StundenGesamtHHMM setter
    ''' reads it to restore the sign.
    ''' </summary>
    Public Property MinusStd As String

    Public Property MitarbeiterList As List(Of DataObjectMitarbeiter)
    Public Property MitarbeiterRecNr As Long

    Public Property PrjList As List(Of String)
        Get
            Return _PrjList
        End Get
        Set(value As List(Of String))
            _PrjList = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("PrjList")

        End Set
    End Property
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            _PrjNr = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("PrjNr")
        End Set
    End Property
    Private _PrjNr As String


    Public Property PrjTypen As List(Of DataObjectPrjTyp)
    Public Property RecordNr As Long

    Public Property StdGesamtIsEnabled As Boolean

    Public Property StundenGesamt As Double
        Get
            Return _StundenGesamt
        End Get
        Set(value As Double)
            ' The sign is kept apart because StundenGesamtHHMM is read back as a time of day,
            ' which is never negative.
            If value < 0 Then
                _MinusStd = "-"
            Else
                _MinusStd = String.Empty
            End If
            sendPropertyChanged("MinusStd")
            _StundenGesamt = value

            ' _StundenGesamt is stored first so the HHMM mirror, the end time and the Lohnart
            ' check all use the new value. The mirror is written to its field, so the
            ' StundenGesamtHHMM setter does not run again.
            _StundenGesamtHHMM = ConvertHoursToHHMMDate(_StundenGesamt)
            sendPropertyChanged("StundenGesamtHHMM")
            ' CalcEndTime writes _ZeitGeht directly, so the ZeitGeht setter and TimeDialog are not
            ' triggered.
            If _ImpoZeitApp Then
                CalcEndTime()
                sendPropertyChanged("ZeitGeht")
            End If
            ' StundenLohnartVerbucht must already be assigned, because the check calls FindAll on
            ' it.
            CheckStdGesamtMitLohnarten()
        End Set
    End Property
    Private _StundenGesamt As Double
    Public Property StundenGesamtHHMM As DateTime?
        Get
            Return _StundenGesamtHHMM
        End Get
        Set(value As DateTime?)
            _StundenGesamtHHMM = value
            Try
                If _StundenGesamtHHMM.HasValue Then
                    ' Takes only the time of day as hours rounded to two places, e.g. 07:45 gives
                    ' 7.75; the date part is ignored.
                    _StundenGesamt = Math.Round((_StundenGesamtHHMM.Value - _StundenGesamtHHMM.Value.Date).TotalHours, 2)
                    ' Reapplies the sign saved by the StundenGesamt setter, so -7.75 survives a
                    ' round trip through 07:45.
                    If _MinusStd = "-" Then
                        _StundenGesamt = -StundenGesamt
                    End If
                    sendPropertyChanged("StundenGesamt")
                    If _ImpoZeitApp Then
                        CalcEndTime()
                        sendPropertyChanged("ZeitGeht")
                    End If
                    CheckStdGesamtMitLohnarten()
                End If
            Catch ex As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property
    Private _StundenGesamtHHMM As DateTime?

    Public Property StundenLohnartVerbucht As List(Of DataObjectLohnart)
        Get
            Return _StundenLohnartVerbucht
        End Get
        Set(value As List(Of DataObjectLohnart))
            _StundenLohnartVerbucht = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("StundenLohnartVerbucht")
        End Set
    End Property
    Private _StundenLohnartVerbucht As List(Of DataObjectLohnart)

    Public Property Tätigkeit As String
        Get
            Return _Tätigkeit
        End Get
        Set(value As String)
            _Tätigkeit = value
            If Settings.RegisterChanges Then NotifyPropertyChanged("Tätigkeit")
        End Set
    End Property
    Private _Tätigkeit As String

    Public Property ZeitGeht As DateTime?
        Get
            Return _ZeitGeht
        End Get
        Set(value As DateTime?)
            'es soll nur gemeldet werden wenn sich die Zeit gegenüber dem aktuellen Wert ändert, nicht bei Neueingabe bei einer App-Impo
            Dim blnOK = False
            ' Comparing nullable dates gives Nothing when either side is Nothing, and If treats
            ' that as False. So the dialog opens only when an existing time is replaced by a
            ' different one, not on a first assignment or when the time is cleared.
            If _ZeitGeht <> value Then blnOK = True
            ' The previous value is kept so TimeDialog can restore its hour and minute when the
            ' change is rejected or cancelled.
            _ZeitGehtMerker = _ZeitGeht
            _ZeitGeht = value
            If blnOK Then
                If Not _IgnoreChanges Then TimeDialog(2)
            End If
            If Settings.RegisterChanges Then NotifyPropertyChanged("ZeitGeht")
        End Set
    End Property
    Private _ZeitGeht As DateTime?
    Private _ZeitGehtMerker As DateTime?

    Public Property ZeitKommt As DateTime?
        Get
            Return _ZeitKommt
        End Get
        Set(value As DateTime?)
            'es soll nur gemeldet werden wenn sich die Zeit gegenüber dem aktuellen Wert ändert, nicht bei Neueingabe bei einer App-Impo
            Dim blnOK = False
            ' Same rule as ZeitGeht; TimeDialog(1) marks the come time as the edited side.
            If _ZeitKommt <> value Then blnOK = True
            _ZeitKommtMerker = _ZeitKommt
            _ZeitKommt = value
            If blnOK Then
                If Not _IgnoreChanges Then TimeDialog(1)
            End If
            If Settings.RegisterChanges Then NotifyPropertyChanged("ZeitKommt")
        End Set
    End Property
    Private _ZeitKommt As DateTime?
    Private _ZeitKommtMerker As DateTime?

    Public Property KommtGehtVisibility As Windows.Visibility

    Public Property ZusatzInfo As String

#End Region

#Region "Functions"
    ''' <summary>
    ''' calculates GehtZeit if ImpoApp
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CalcEndTime()
        ' Example: come 07:00 and 8.5 hours give 510 minutes, so go becomes 15:30. Without a come
        ' time, the go time is left unchanged.
        Try
            If _ZeitKommt.HasValue Then
                Dim intGehtZeit As DateTime
                intGehtZeit = _ZeitKommt.Value
                intGehtZeit = DateAdd(DateInterval.Minute, Math.Round(_StundenGesamt * 60, 0), intGehtZeit)
                _ZeitGeht = intGehtZeit
            End If
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' If the nonzero hours already sum to the total, nothing moves. With none booked, the whole
    ''' total goes to the default Lohnart from AppSettings (matched by Nummer), or to the first
    ''' entry when there is no default. With exactly one booked, that entry takes the total; with
    ''' two or more, the split is left alone. E.g. total 9 with one entry at 8 sets it to 9, while 5
    ''' and 3 stay as they are.
    ''' </summary>
    Private Sub CheckStdGesamtMitLohnarten()
        Dim lstMitStdLohnart = _StundenLohnartVerbucht.FindAll(Function(fc) fc.Stunden <> 0)
        Dim dblStdLohnart As Double = 0
        For Each objLohnart In lstMitStdLohnart
            dblStdLohnart += objLohnart.Stunden
        Next
        If _StundenGesamt <> dblStdLohnart Then
            If lstMitStdLohnart.Count = 0 Then
                Dim objLohnart = AppSettings.Lohnarten.FirstOrDefault(Function(fc) fc.IsDefault)
                If IsNothing(objLohnart) Then
                    _StundenLohnartVerbucht(0).Stunden = _StundenGesamt
                Else
                    For Each objL In _StundenLohnartVerbucht
                        If objL.Nummer = objLohnart.Nummer Then
                            objL.Stunden = _StundenGesamt
                            Exit For
                        End If
                    Next
                End If
            ElseIf lstMitStdLohnart.Count = 1 Then
                lstMitStdLohnart(0).Stunden = _StundenGesamt
                _Changed = True
            End If
        End If
        Dim strLA As String = String.Empty
        ' Filtered again because the branches above may have given an entry nonzero hours.
        lstMitStdLohnart = _StundenLohnartVerbucht.FindAll(Function(fc) fc.Stunden <> 0)
        For Each L In lstMitStdLohnart
            If L.Stunden <> 0 Then
                ' Adds one line per booked Lohnart, such as "Name (5.50)", ended by CR LF.
                strLA = strLA & L.Bezeichnung & " (" & L.Stunden.ToString("0.00") & ") " & Chr(13) & Chr(10)
            End If
        Next
        _LohnartenInfo = strLA
        sendPropertyChanged("LohnartenInfo")

        ' The total stays editable only while at most one Lohnart carries hours, since with
        ' several the code above leaves a changed total unassigned.
        If lstMitStdLohnart.Count < 2 Then
            StdGesamtIsEnabled = True
        Else
            StdGesamtIsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Only sets Changed; events for bindings are raised separately through sendPropertyChanged.
    ''' </summary>
    Private Sub NotifyPropertyChanged(pstrInfo As String)
        Me.Changed = True
    End Sub

    ''' <summary>
    ''' Raises PropertyChanged for the given name whether or not Settings.RegisterChanges is on.
    ''' </summary>
    Friend Overridable Sub sendPropertyChanged(sProp As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(sProp))
    End Sub

#Region "Sorting"

    ''' <summary>
    ''' Function used for sorting 
    ''' </summary>
    ''' <returns>return = >  1 if item1 > item2; = 0 when item1 = item2</returns>
    ''' <remarks></remarks>
    Public Shared Function SortByDatumPrjNr(item1 As DataObjectLohnwertErfassung, item2 As DataObjectLohnwertErfassung) As Integer
        ' Orders by Datum and uses PrjNr, compared with String.CompareTo, only as a tie-breaker;
        ' the signature fits a Comparison delegate for List.Sort.
        Dim intResult As Integer = item1.Datum.CompareTo(item2.Datum)
        '' If they are equal 
        If (intResult = 0) Then
            intResult = item1.PrjNr.CompareTo(item2.PrjNr)
        Else
        End If
        Return intResult
    End Function

#End Region

#End Region

#Region "Events"

    ''' <summary>
    ''' pintChanged names the edited side: 1 for ZeitKommt, 2 for ZeitGeht. A reversed pair is
    ''' rejected and the edited time restored. Otherwise KorrekturKommtGehtZeit offers two choices:
    ''' keep the new times and recompute the total, or keep the total and move the other end.
    ''' </summary>
    Private Sub TimeDialog(pintChanged As Integer)
        Try
            ' Either time missing ends here with a message, and no value is changed.
            If IsNothing(_ZeitKommt) Or IsNothing(_ZeitGeht) Then
                MessageBox.Show("ungültige Zeiten (Format=HH:MM) ein.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim dtmKommt As DateTime
            Dim dtmGeht As DateTime
            Dim dbLStd As Double

            dtmKommt = _ZeitKommt.Value
            dtmGeht = _ZeitGeht.Value
            ' Seconds are set to 0 so that minute differences and the HH:mm texts come from whole
            ' minutes.
            dtmKommt = New DateTime(DatePart(DateInterval.Year, dtmKommt), DatePart(DateInterval.Month, dtmKommt), DatePart(DateInterval.Day, dtmKommt), DatePart(DateInterval.Hour, dtmKommt), DatePart(DateInterval.Minute, dtmKommt), 0)
            dtmGeht = New DateTime(DatePart(DateInterval.Year, dtmGeht), DatePart(DateInterval.Month, dtmGeht), DatePart(DateInterval.Day, dtmGeht), DatePart(DateInterval.Hour, dtmGeht), DatePart(DateInterval.Minute, dtmGeht), 0)
            dbLStd = _StundenGesamt


            ' Example: come 17:00 with go 16:00 is rejected. The edited side gets back the hour
            ' and minute held in its Merker field, on the date it now has.
            If dtmKommt > dtmGeht Then
                MessageBox.Show("KOMMT-Zeit endet nach der GEHT-Zeit.", "prüfe Eingaben...", MessageBoxButton.OK, MessageBoxImage.Information)
                If pintChanged = 1 Then
                    If _ZeitKommtMerker.HasValue Then
                        Dim dtm As New DateTime(_ZeitKommt.Value.Year, _ZeitKommt.Value.Month, _ZeitKommt.Value.Day, _ZeitKommtMerker.Value.Hour, _ZeitKommtMerker.Value.Minute, 0)
                        ' Guarded so the restoring assignment does not run TimeDialog again.
                        _IgnoreChanges = True
                        ZeitKommt = dtm
                        _IgnoreChanges = False
                        Exit Sub
                    End If
                ElseIf pintChanged = 2 Then
                    If _ZeitGehtMerker.HasValue Then
                        Dim dtm As New DateTime(_ZeitGeht.Value.Year, _ZeitGeht.Value.Month, _ZeitGeht.Value.Day, _ZeitGehtMerker.Value.Hour, _ZeitGehtMerker.Value.Minute, 0)
                        _IgnoreChanges = True
                        ZeitGeht = dtm
                        _IgnoreChanges = False
                    End If
                End If
                Exit Sub
            End If

            Dim objDiag = New KorrekturKommtGehtZeit

            If pintChanged = 1 Then
                ' Example for an edited come time: come 08:00, go 16:30 and total 8.0 give 510
                ' minutes, offered as 8.5 hours. The alternative is a go time of 08:00 plus 480
                ' minutes, which is 16:00.
                Dim lngDiff As Long = DateDiff(DateInterval.Minute, dtmKommt, dtmGeht)
                dbLStd = lngDiff / 60
                objDiag.radbtnStunden.Content = "neue Arbeitszeit = " & ConvertHoursToHHMMString(lngDiff / 60, False) & " Stunden."
                Dim dtmGeht1 = dtmKommt
                dtmGeht1 = DateAdd(DateInterval.Minute, Math.Round(_StundenGesamt * 60, 2), dtmGeht1)
                dtmGeht = dtmGeht1
                objDiag.radbtnKommtGeht.Content = "Ende (GEHT) der Arbeitszeit = " & dtmGeht1.ToString("HH:mm") & " Uhr"
            ElseIf pintChanged = 2 Then
                ' Example for an edited go time: come 08:00, go 17:00 and total 8.0 offer 9 hours.
                ' The alternative is a come time of 17:00 minus 480 minutes, which is 09:00.
                Dim lngDiff As Long = DateDiff(DateInterval.Minute, dtmKommt, dtmGeht)
                objDiag.radbtnStunden.Content = "neue Arbeitszeit = " & ConvertHoursToHHMMString(lngDiff / 60, False) & " Stunden."
                Dim dtmKommt1 As Date = dtmGeht
                dtmKommt1 = DateAdd(DateInterval.Minute, -Math.Round(_StundenGesamt * 60, 2), dtmKommt1)
                dtmKommt = dtmKommt1
                objDiag.radbtnKommtGeht.Content = "Beginn (KOMMT) der Arbeitszeit = " & dtmKommt1.ToString("HH:mm") & " Uhr"
                dbLStd = lngDiff / 60
            End If

            objDiag.ShowDialog()

            ' Cancel restores the edited time from its Merker value; if there is none, the new
            ' time stays.
            If objDiag.DialogResult = KorrekturKommtGehtZeit.DialogResultValue.Cancel Then
                If pintChanged = 1 Then
                    If _ZeitKommtMerker.HasValue Then
                        Dim dtm As New DateTime(_ZeitKommt.Value.Year, _ZeitKommt.Value.Month, _ZeitKommt.Value.Day, _ZeitKommtMerker.Value.Hour, _ZeitKommtMerker.Value.Minute, 0)
                        _IgnoreChanges = True
                        ZeitKommt = dtm
                        _IgnoreChanges = False
                    End If
                ElseIf pintChanged = 2 Then
                    If _ZeitGehtMerker.HasValue Then
                        Dim dtm As New DateTime(_ZeitGeht.Value.Year, _ZeitGeht.Value.Month, _ZeitGeht.Value.Day, _ZeitGehtMerker.Value.Hour, _ZeitGehtMerker.Value.Minute, 0)
                        _IgnoreChanges = True
                        ZeitGeht = dtm
                        _IgnoreChanges = False
                    End If
                End If
            ElseIf objDiag.DialogResult = KorrekturKommtGehtZeit.DialogResultValue.StundenGesamtChanged Then
                ' The first Lohnart with positive hours absorbs the whole difference before
                ' StundenGesamt is set, so the check that follows sees matching sums and leaves
                ' the split alone. E.g. with 5 and 3 booked, total 8 and new total 8.5, the first
                ' becomes 5.5.
                dbLStd = Math.Round(dbLStd, 2)
                ' hier Stundenverteilung festlegen - die erste verbuchte Lohnart übernimmt die Differenz
                For Each lArt In StundenLohnartVerbucht
                    If lArt.Stunden > 0 Then
                        lArt.Stunden = Math.Round(lArt.Stunden + dbLStd - _StundenGesamt, 2)
                        Exit For
                    End If
                Next
                ' Setting StundenGesamt updates the HHMM mirror, the end time for app imports and
                ' the Lohnart summary; the HHMM assignment then derives the total again from that
                ' time of day.
                StundenGesamt = dbLStd
                StundenGesamtHHMM = ConvertHoursToHHMMDate(dbLStd)

            ElseIf objDiag.DialogResult = KorrekturKommtGehtZeit.DialogResultValue.KommtGehtChanged Then
                ' Both times are written under the guard so neither setter reopens the dialog.
                ' They are then announced explicitly, because their setters only flag Changed.
                _IgnoreChanges = True
                ZeitKommt = dtmKommt
                ZeitGeht = dtmGeht
                _IgnoreChanges = False
                sendPropertyChanged("ZeitKommt")
                sendPropertyChanged("ZeitGeht")
            End If
        Catch ex As Exception
            ' Any error here, including one from the dialog, is logged as a warning, and values
            ' already assigned are kept.
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
        End Try
    End Sub
#End Region

End Class
End Namespace
