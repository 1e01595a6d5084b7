' Converts a list of construction phases into all-day Telerik appointments, held in the
' Appointments collection that a schedule view binds to. The constructor creates the collection
' and fills it once through SetAppointments. Each phase's body text comes from its matching
' AppSettings.ProjektAuswahl entry, its repair data and its Fremdleistung flag. Its colour comes
' from a category brush, and its "Projekt" resource is either the shared repair name or the
' project number. When a Bauleiter personnel number is given, phases of projects led by someone
' else are dropped.
Imports System.ComponentModel
Imports Common.VB
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Collections.ObjectModel
Imports Telerik.Windows.Data

Public Class ViewModelProjektKalender
    ''' <summary>
    ''' All repair phases share this one resource name, so they group together instead of by project
    ''' number.
    ''' </summary>
    Public Const _ResNameReparatur As String = "Reparatur"
    Private _Appointments As ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Appointment)

    Public Sub New(ByVal pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), ByVal pstrBauleiterPersNr As String)
        Try
            _Appointments = New ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Appointment)
            SetAppointments(pBauphasen, pstrBauleiterPersNr)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Public Property Appointments() As ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Appointment)
        Get
            Return _Appointments
        End Get
        Set(ByVal value As _
            ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Appointment))
            _Appointments = value
        End Set
    End Property

    ''' <summary>
    ''' Any exception, including one from a Nothing phase list, ends the loop and is shown in a
    ''' message box; appointments added before the failure stay in the collection.
    ''' </summary>
    Private Sub SetAppointments(ByVal pBauphasen As List(Of CommonPlanBZP.DataObjects.Bauphase), ByVal pstrBauleiterPersNr As String)
        Dim lststrFilterBauleiter As New List(Of String)
        Dim lstcolor As New List(Of System.Windows.Media.Brush)

        Try

            For Each bp As CommonPlanBZP.DataObjects.Bauphase In pBauphasen
                Dim app As New Telerik.Windows.Controls.ScheduleView.Appointment
                Dim blnFilterBauleiter As Boolean = False

                app.Subject = bp.PrjNr & " - " & bp.Bezeichnung

                ' Only the first entry with the same PrjNr is used. If no entry matches, the body
                ' gets no customer line and the filter flag stays False, so the phase is kept even
                ' when filtering.
                For Each prj As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                    If prj.PrjNr = bp.PrjNr Then
                        If Not String.IsNullOrEmpty(prj.Kunde) Then
                            app.Body &= "Kunde: " & prj.Kunde & vbNewLine
                        End If
                        If Not String.IsNullOrEmpty(prj.Suchbegriff) Then
                            app.Body &= prj.Suchbegriff & vbNewLine
                        End If
                        ' Filtering applies only to a non-empty number; with filter "123", a
                        ' project whose BauleiterPersNr is "456" is excluded.
                        If Not String.IsNullOrEmpty(pstrBauleiterPersNr) AndAlso prj.BauleiterPersNr <> pstrBauleiterPersNr Then
                            blnFilterBauleiter = True
                        End If
                        Exit For
                    End If
                Next

                ' This text is appended directly after any previous line without its own line
                ' break.
                If bp.Fremdleistung Then
                    app.Body &= "Fremdleistung"
                End If


                app.Importance = Importance.None

                Dim clr As System.Windows.Media.Brush
                If bp.Reparatur Then
                    Dim strsuchb As String
                    app.Body &= vbNewLine & vbNewLine & "Auftragsnummer: " & bp.PrjNr
                    strsuchb = AppSettings.GetSuchbegriffFromProjektAuswahl(bp.PrjNr, bp.Reparatur)
                    If Not String.IsNullOrEmpty(strsuchb) Then
                        app.Body &= vbNewLine & strsuchb
                    Else
                        app.Body &= vbNewLine & "kein Suchbegriff"
                    End If
                    clr = AppSettings.ColorReparatur
                Else
                    clr = AppSettings.ColorBauphaseProjektkalender
                End If


                ' The start is cut to midnight, so a Beginn of 3 March 14:30 gives 3 March
                ' 00:00:00.
                app.Start = New DateTime(DatePart(DateInterval.Year, bp.Beginn), DatePart(DateInterval.Month, bp.Beginn), _
                        DatePart(DateInterval.Day, bp.Beginn), 0, 0, 0)
                ' The end date comes from the helper using the start, duration and Saturday flag;
                ' setting it to 23:59:59 makes the last day fully covered.
                Dim datEndbp As DateTime = DateTimeFunctions.DateBauphaseEndCheckWeekEnd(bp.Beginn, bp.Dauer, bp.SamstagArbeit)
                app.End = New DateTime(DatePart(DateInterval.Year, datEndbp), DatePart(DateInterval.Month, datEndbp), _
                        DatePart(DateInterval.Day, datEndbp), 23, 59, 59)
                app.Category = New Category With {.CategoryBrush = clr}
                app.IsAllDayEvent = True
                app.Url = bp.URL

                'bemalung
                If bp.Reparatur Then
                    app.Resources.Add(New Resource(_ResNameReparatur, "Projekt"))
                Else
                    If Not blnFilterBauleiter Then
                        app.Resources.Add(New Resource(bp.PrjNr, "Projekt"))
                    End If
                End If

                ' Filtered phases are built but never added, so they do not appear in the view.
                If Not blnFilterBauleiter Then
                    _Appointments.Add(app)
                End If

            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub
End Class
