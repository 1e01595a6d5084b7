' Prints one of two reports through an external report program. For the planning overview, the
' schedule shown in the main window is exported page by page as JPEG screenshots. For the yearly
' utilization, a helper evaluation window is exported as a single screenshot. In both cases the
' images and an XML descriptor go to a temp folder, and the report program is started with a
' command line that points at that XML. The window's Loaded handler fills the year list that the
' utilization branch reads. The expander handlers keep only one print section open and show the
' print button in the header of the open section.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media.Imaging
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Media.Imaging
Imports Common.VB.Data.Entities
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Public Class DruckAuswahl

    ''' <summary>
    ''' Fills the year combo box with the previous, current and next year, so for a current year Y
    ''' the items are Y-1, Y and Y+1. Each Tag holds the year as a string, which the utilization
    ''' print later converts with CInt.
    ''' </summary>
    Private Sub InitControls()

        Try
            With radcboAuswertungAuslastungKalenderjahr
                ' Clearing first means a second Loaded event rebuilds the three items instead of
                ' appending duplicates.
                .Items.Clear()
                .Items.Add(New RadComboBoxItem With {.Content = (DateAndTime.DatePart(DateInterval.Year, Date.Today, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) - 1).ToString, .Tag = (DateAndTime.DatePart(DateInterval.Year, Date.Today, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) - 1).ToString})
                .Items.Add(New RadComboBoxItem With {.Content = (DateAndTime.DatePart(DateInterval.Year, Date.Today)).ToString, .Tag = (DateAndTime.DatePart(DateInterval.Year, Date.Today)).ToString})
                .Items.Add(New RadComboBoxItem With {.Content = (DateAndTime.DatePart(DateInterval.Year, Date.Today, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1).ToString, .Tag = (DateAndTime.DatePart(DateInterval.Year, Date.Today, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1).ToString})
                ' Preselecting the middle item makes the current year the default and ensures
                ' SelectedItem is set when the utilization button reads its Tag.
                .SelectedIndex = 1
            End With
        Catch ex As Exception
            ' Errors are shown to the user and swallowed, so the window stays open.
            CdMsgBox.ShowErr(ex,, MessageBoxButton.OK)
        End Try

    End Sub

#Region "Loadings"

    Private Sub Event_DruckAuswahl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            InitControls()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex,, MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radAuswahl_Checked(sender As Object, e As RoutedEventArgs)
        Try
        Catch ex As Exception
            CdMsgBox.ShowErr(ex,, MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Click Events"

    ''' <summary>
    ''' Handles both print buttons and chooses the branch by comparing the sender reference. Each
    ''' branch builds strCommandKeyValue, and the report program is started only after the Select,
    ''' so any Exit Sub before that point skips the launch.
    ''' </summary>
    Private Sub Event_btnPrint_Click(sender As Object, e As RoutedEventArgs) Handles btnPrintProjektübersicht.Click, btnPrintAuslastung.Click


        Dim strCommandKeyValue As String = String.Empty
        ' The page size is read for both buttons but is used only by the overview branch.
        Dim intProjekteProSeite As Integer = CInt(radnumProjekteSeite.Value)
        Dim strTempFolder As String

        Try
            ' Checked before anything is exported, so no temp files are written when the report
            ' program is absent.
            If Not System.IO.File.Exists(WinReportHelper.WinReportFilePath) Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbCrLf & IO.Path.GetDirectoryName(WinReportHelper.WinReportFilePath) & " vor.", "", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            strTempFolder = WinReportHelper.TempPath
            ' Both branches write their images and XML into this folder, so it must exist before
            ' the first export.
            If Not IO.Directory.Exists(strTempFolder) Then IO.Directory.CreateDirectory(strTempFolder)


            Select Case True
                Case sender Is btnPrintProjektübersicht
                    '*******************************************************************************
                    'Variante Planung Projekt- / Kolonnenübersicht - Wird mit RDLC_WinReport gedruckt
                    '*******************************************************************************
                    Dim radScheduleViewOriginal As RadScheduleView
                    Dim timeLineViewOriginal As TimelineViewDefinition
                    Dim resourcesTypes As ObservableCollection(Of ResourceType)
                    Dim grdPrintFrame As Grid

                    ' The company's default view decides which schedule, timeline, resource
                    ' collection and surrounding grid are captured. The standard view uses
                    ' controls directly on the main window, and column planning uses the nested
                    ' Kolonnenplanung control.
                    If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                        radScheduleViewOriginal = CType(My.Application.MainWindow, Main).radSchedProjektÜbersicht
                        timeLineViewOriginal = CType(My.Application.MainWindow, Main).radschedViewTimeLineProjektÜbersicht
                        resourcesTypes = ViewModelProjektÜbersicht.ResourcesTypes
                        grdPrintFrame = CType(My.Application.MainWindow, Main).grdStandardplanung
                    ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                        radScheduleViewOriginal = CType(My.Application.MainWindow, Main).Kolonnenplanung.radschedKolonnenÜbersicht
                        timeLineViewOriginal = CType(My.Application.MainWindow, Main).Kolonnenplanung.radschedViewTimeLineKolonnenÜbersicht
                        resourcesTypes = ViewModelKolonnenÜbersicht.ResourcesTypes
                        grdPrintFrame = CType(My.Application.MainWindow, Main).Kolonnenplanung.grdKolonnenplanung
                    End If


                    ' Start date and visible days are taken before paging begins and are used only
                    ' for the report title.
                    Dim datStartDate As Date = radScheduleViewOriginal.VisibleRange.Start
                    Dim intSichbareTage As Integer = timeLineViewOriginal.VisibleDays
                    Dim lstPngPfad As New List(Of String)
                    ' Only the first resource type is paged. Example: 23 resources at 10 per page
                    ' gives 23 \ 10 = 2, and since 23 Mod 10 = 3 is above 0 the result becomes 3
                    ' pages.
                    Dim intAnzResources As Integer = resourcesTypes(0).Resources.Count
                    Dim intPrintSeiten As Integer = intAnzResources \ intProjekteProSeite
                    If intAnzResources Mod intProjekteProSeite > 0 Then intPrintSeiten += 1

                    'kopiere ResourceType
                    Dim resTypeCopy As New ResourceType With {.DisplayName = resourcesTypes.Item(0).DisplayName, .Name = resourcesTypes.Item(0).Name}
                    'kopiere ResourcenListe
                    For Each item As Telerik.Windows.Controls.IResource In resourcesTypes.Item(0).Resources
                        resTypeCopy.Resources.Add(item)
                    Next

                    Dim dblPrjAuswahlWidth As Double = 0
                    ' In column planning, the project selection column is collapsed to zero width
                    ' so the screenshot holds only the schedule. Its actual width is saved for the
                    ' Finally block.
                    If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                        '<- Achtung! wird ggf. auf 0 gesetzt
                        dblPrjAuswahlWidth = CType(My.Application.MainWindow, Main).Kolonnenplanung.grdcolPrjAuswahl.ActualWidth
                        CType(My.Application.MainWindow, Main).Kolonnenplanung.grdcolPrjAuswahl.Width = New GridLength(0)
                    End If

                    ' The Finally block restores the column width and the full resource list even
                    ' when an export throws.
                    Try
                    For i = 0 To intPrintSeiten - 1
                        ' Removing the type from the ObservableCollection and adding it back after
                        ' refilling its resources raises Remove and Add notifications, which lets
                        ' the bound schedule view pick up the changed rows.
                        Dim resType As ResourceType = resourcesTypes.Item(0)
                        resourcesTypes.Remove(resType)
                        resType.Resources.Clear()

                        ' Page i covers the snapshot indices from i times the page size up to one
                        ' below the next page's start. Example: with 10 per page, page i = 2 spans
                        ' 20 to 29, and with 23 resources only indices 20, 21 and 22 are added.
                        Dim intStartindex As Integer = i * intProjekteProSeite
                        Dim intEndindex As Integer = intStartindex + intProjekteProSeite - 1
                        Dim intLoopIndex As Integer = 0
                        For Each item As Telerik.Windows.Controls.IResource In resTypeCopy.Resources
                            If intLoopIndex >= intStartindex AndAlso intLoopIndex <= intEndindex Then
                                resType.Resources.Add(item)
                            End If
                            intLoopIndex += 1
                            If intLoopIndex > intAnzResources Then Exit For
                        Next
                        resourcesTypes.Add(resType)

                        ' UpdateLayout runs measure and arrange right away, so the export that
                        ' follows captures the rows of the current page instead of the previous
                        ' layout.
                        If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                            CType(My.Application.MainWindow, Main).grdStandardplanung.UpdateLayout()
                        ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                            CType(My.Application.MainWindow, Main).Kolonnenplanung.grdKolonnenplanung.UpdateLayout()
                        End If


                        ' Page files are numbered from 1, and any file left from an earlier run is
                        ' deleted before exporting. The list keeps the paths in page order for the
                        ' XML.
                        Dim strPngPfad As String = strTempFolder & "\ReportProjektÜbersicht_" & (i + 1).ToString & ".jpg"
                        If IO.File.Exists(strPngPfad) Then IO.File.Delete(strPngPfad)
                        grdPrintFrame.ExportToImage(strPngPfad, New JpegBitmapEncoder())
                        lstPngPfad.Add(strPngPfad)
                    Next
                    Finally
                    ' The width is restored only if a positive width was saved, so a column that
                    ' was already at zero width stays that way.
                    If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung AndAlso dblPrjAuswahlWidth > 0 Then
                        'Originalzustand wieder herstellen
                        CType(My.Application.MainWindow, Main).Kolonnenplanung.grdcolPrjAuswahl.Width = New GridLength(dblPrjAuswahlWidth)
                    End If


                    'setze wieder Originalzustand des viewresourceType
                    Dim resTypeCopy2 As ResourceType = resourcesTypes.Item(0)
                    ' The same ResourceType instance that was paged is refilled from the snapshot
                    ' in its original order, so after printing the view again shows every
                    ' resource.
                    resourcesTypes.Remove(resTypeCopy2)
                    resTypeCopy2.Resources.Clear()
                    For Each item As Telerik.Windows.Controls.IResource In resTypeCopy.Resources
                        resTypeCopy2.Resources.Add(item)
                    Next
                    resourcesTypes.Add(resTypeCopy2)

                    ' The layout is refreshed again so the main window shows the full list once
                    ' the Try block ends.
                    If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                        CType(My.Application.MainWindow, Main).grdStandardplanung.UpdateLayout()
                    ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                        CType(My.Application.MainWindow, Main).Kolonnenplanung.grdKolonnenplanung.UpdateLayout()
                    End If


                    End Try

                    ' The standard view gives "Projektübersicht" and any other value gives
                    ' "Kolonnenübersicht". The end date is the start plus VisibleDays - 1. For
                    ' example, a view starting on day 1 with 14 visible days ends on day 14.
                    Dim strXmlReportTitle As String = (If(AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard, "Projektübersicht", "Kolonnenübersicht")) & " (Zeitraum: " & datStartDate.ToString("dd.MM.yy") & " bis " & DateAdd(DateInterval.Day, (intSichbareTage - 1), datStartDate).ToString("dd.MM.yy") & ")"
                    ' The XML carries the title, an empty second value and the page image paths,
                    ' and the report program reads it through the XML argument below.
                    XMLData.WriteXMLFileScreenshot(strTempFolder & "\ReportProjektÜbersicht.xml", strXmlReportTitle, String.Empty, lstPngPfad)

                    '  A4: 1001
                    '  A3: 1002
                    Dim strReportTyp As String = CStr(IIf(radFormatA4.IsChecked, "1001", "1002"))


                    ' The command line names the report module chosen by the paper format, the
                    ' company number and the XML path. Values are wrapped in doubled quote
                    ' characters, so a temp path containing spaces stays a single argument.
                    strCommandKeyValue = "Modul=""" & strReportTyp & """ FirmenNr=" & AppSettings.FirmenNr.ToString & " Modus=""P"" WinState=""M"" XML=""" & strTempFolder & "\ReportProjektÜbersicht.xml" & """"

                Case sender Is btnPrintAuslastung
                    '******************************************************
                    'Variante Auslastung im Prjekt - Wird mit RDLC_WinReport gedruckt
                    '******************************************************
                    Dim intAuswahlKalenderjahr As Integer = CInt(CType(radcboAuswertungAuslastungKalenderjahr.SelectedItem, RadComboBoxItem).Tag)
                    Dim strExportXMLFileName As String

                    ' The year comes from the Tag of the selected combo item. DataSource is read
                    ' through the class rather than the instance, so these count checks look at
                    ' data shared by the type, not only at this window.
                    Dim csInstance As New AuswertungAuslastung(intAuswahlKalenderjahr, True)
                    With csInstance
                        ' Without data the window is collapsed and minimized, so calling Show does
                        ' not display anything visible before it is closed.
                        If AuswertungAuslastung.DataSource.Count = 0 Then
                            .Visibility = Visibility.Collapsed
                            .WindowState = WindowState.Minimized
                        Else
                            .Visibility = Visibility.Visible
                            .WindowState = WindowState.Normal
                        End If

                        ' The window is shown before exporting so that its LayoutRoot has been
                        ' laid out and can be rendered to an image.
                        .Show()
                        Try

                        ' The image and XML are written only when there is data. Otherwise no XML
                        ' file name is assigned and no export happens.
                        If AuswertungAuslastung.DataSource.Count > 0 Then
                            'Screenshot Speichern
                            Dim strExportImageFileName As String = strTempFolder & "\AuslastungJahresübersicht.jpg"
                            strExportXMLFileName = strTempFolder & "\AuslastungJahresübersicht.xml"
                            csInstance.LayoutRoot.ExportToImage(strExportImageFileName, New JpegBitmapEncoder())
                            XMLData.WriteXMLFile_Auslastung(strExportXMLFileName, strExportImageFileName)
                        End If

                        Finally
                        ' Closing inside Finally ensures the helper window does not stay open,
                        ' even when the export or XML writing fails.
                        .Close()
                        End Try
                        ' With no data the handler returns here without starting the report and
                        ' without any message to the user.
                        If AuswertungAuslastung.DataSource.Count = 0 Then Exit Sub
                    End With

                    'Report Starten:
                    strCommandKeyValue = "Modul=""1003"" FirmenNr=" & AppSettings.FirmenNr.ToString & " Modus=""P"" WinState=""M"" XML=""" & strExportXMLFileName & """"

            End Select

            'Start WinReport
            WinReportHelper.StartWinReport(strCommandKeyValue, False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex,, MessageBoxButton.OK)
        End Try

    End Sub
#End Region

#Region "Expander Events"

    ''' <summary>
    ''' Gives the expanders accordion behaviour. Every other RadExpander in stpExpanders is
    ''' collapsed and the buttons in its StackPanel header are hidden. Then the first button in the
    ''' sender's header is made visible.
    ''' </summary>
    Private Sub Event_radexpDruck_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpDruckProjektübersicht.Expanded, radexpDruckAuslastung.Expanded

        Try
            For Each item As UIElement In stpExpanders.Children
                If TypeOf item Is RadExpander Then

                    Dim rmp_item As RadExpander = CType(item, RadExpander)

                    ' This is a reference comparison, so only the expander that raised the event
                    ' stays open. Children of stpExpanders that are not RadExpander controls are
                    ' left alone.
                    If Not rmp_item Is DirectCast(sender, Telerik.Windows.Controls.RadExpander) Then
                        rmp_item.IsExpanded = False

                        ' Header buttons are touched only when the header is a StackPanel. Any
                        ' other header content is left unchanged.
                        Dim objTmp As Object = rmp_item.Header
                        If TypeOf (objTmp) Is StackPanel Then
                            Dim stp_item As StackPanel = CType(objTmp, StackPanel)
                            For Each child As UIElement In stp_item.Children
                                If TypeOf child Is Button Then
                                    CType(child, Button).Visibility = Visibility.Collapsed
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            Dim expander As RadExpander = CType(sender, RadExpander)
            Dim obj As Object = expander.Header
            If TypeOf (obj) Is StackPanel Then
                Dim stp_item As StackPanel = CType(obj, StackPanel)
                For Each child As UIElement In stp_item.Children
                    If TypeOf child Is Button Then
                        CType(child, Button).Visibility = Visibility.Visible
                        ' Only the first button found is shown, while the loop above and the
                        ' Collapsed handler hide every button in a header.
                        Exit For
                    End If
                Next
            End If

            Select Case True
                Case sender Is radexpDruckProjektübersicht

                Case sender Is radexpDruckAuslastung

            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex,, MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Hides every button in the header of the expander that was collapsed.
    ''' </summary>
    Private Sub Event_radexpDruck_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radexpDruckProjektübersicht.Collapsed, radexpDruckAuslastung.Collapsed
        Try
            If TypeOf sender Is RadExpander Then
                Dim expander As RadExpander = CType(sender, RadExpander)
                Dim obj As Object = expander.Header
                ' Header is typed Object, so Children is resolved by late binding at run time. A
                ' header without such a member raises an error, which the Catch below reports.
                For Each child As UIElement In obj.Children
                    If TypeOf child Is Button Then
                        CType(child, Button).Visibility = Visibility.Collapsed
                    End If
                Next
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex,, MessageBoxButton.OK)
        End Try
    End Sub
#End Region


End Class
