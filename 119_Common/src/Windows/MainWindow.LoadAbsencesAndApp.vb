' Holds the main window's refresh routines for absences and for the app data shown in the info
' center, plus the handler that forwards reminder-deletion requests. Each loader follows the same
' pattern: it optionally shows the info panel, runs the data-source call on a worker task, and
' pushes the result to the UI. It then turns a returned error text or an exception into a message
' box and a False result. The Finally block hides the panel again only when that same call showed
' it.
Imports Common.VB
Imports Common.VB.Dialogs
Imports Common.VB.Extensions.Word


Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Navigation
Imports Telerik.Windows.Data
Imports Common.VB.ValueConverter

Namespace Windows

Partial Public Class MainWindow


#Region "Methods"


    ''' <summary>
    ''' The sender's type tells the deletion routine which view asked for it, so exactly one of the
    ''' three view flags can be True, or none for other senders.
    ''' </summary>
    Private Async Sub Evt_RequestErinnerungenLoeschen(sender As Object, e As Events.RequestErinnerungenLoeschenEventArgs)
        Try
            Await ErinnerungenLoeschenAsync(e.NurEigene, TypeOf sender Is UserControls.ucProjekte, TypeOf sender Is UserControls.ucWartung, TypeOf sender Is UserControls.ucArchiv)
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Functions"

    Public Async Function AbwesenheitenAktualisierenAsync(ByVal pdatStichtag As Date, ByVal pbolShowErrMsg As Boolean, ByVal pbolShowInfoPanel As Boolean) As Task(Of Boolean)
        If pbolShowInfoPanel Then Me.InfoPanel("Bitte etwas Geduld, Abwesenheitszeiten werden geladen...", True)

        Try


            Dim lstrErrMsg As String
            Dim datStichtagBis As Date
            Dim lclsAbwesenheiten As Classes.Termine

            lstrErrMsg = ""

            ' The window is 14 days long, counted inclusively: a Stichtag of the 1st gives an end
            ' date of the 14th.
            datStichtagBis = DateAdd(DateInterval.Day, 13, pdatStichtag)

            Dim clsDS As New Classes.DataSource

            ' Loading runs off the UI thread; lstrErrMsg is reset to empty first so that any text
            ' found in it afterwards comes from this call only.
            lclsAbwesenheiten = Await Task.Run(Function() clsDS.AbwesenheitenLaden(pdatStichtag, datStichtagBis, lstrErrMsg))

            ' The UI is updated before the error check, so partial results are still shown when an
            ' error text comes back.
            UIAktualisierenAbwesenheiten(lclsAbwesenheiten)

            ' Any non-empty error text makes the result False, whether or not a message is shown;
            ' pbolShowErrMsg only controls the dialog.
            If Not String.IsNullOrEmpty(lstrErrMsg) Then
                If pbolShowErrMsg Then
                    Common.VB.Dialogs.CdMsgBox.ShowMsg("Die Abwesenheiten konnten nicht geladen werden.",
                                                   "Fehlermeldung",
                                                   "Die Abwesenheiten konnten nicht geladen werden." & vbNewLine & vbNewLine & lstrErrMsg,
                                                   "Details",
                                                   MessageBoxButton.OK,
                                                   MessageBoxImage.Error,
                                                   MessageBoxResult.None)
                End If

                Return False

            Else
                Return True
            End If

        Catch ex As Exception
            If pbolShowErrMsg Then
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "Die Abwesenheiten konnten nicht geladen werden.", MessageBoxButton.OK)
            End If

            Return False

        Finally
            ' Runs on every exit path, including the early returns, so a panel opened at the start
            ' is always closed.
            If pbolShowInfoPanel Then Me.InfoPanel(String.Empty, False)
        End Try
    End Function


    Public Async Function AppAktualisierenAsync(ByVal penuApp As UserControls.ucSelreVex.AppFilter, ByVal pbolShowInfoPanel As Boolean) As Task(Of Boolean)
        Try
            ' With the licensed photo feature and the Photo filter, the info-center header and the
            ' minimized row both collapse to zero height; every other case restores 180 and 210.
            If Classes.AppSettings.CodexAppProPhotoAppLizenziert = True And penuApp = UserControls.ucSelreVex.AppFilter.Photo Then
                rowHeaderInfoCenter.Height = New GridLength(0)
                radtivInfoCenter.MinimizedRowHeight = New GridLength(0)
            Else
                rowHeaderInfoCenter.Height = New GridLength(180)
                radtivInfoCenter.MinimizedRowHeight = New GridLength(210)
            End If

            Dim lbolApp As Boolean = False
            Select Case penuApp
                Case UserControls.ucSelreVex.AppFilter.Doku
                    lbolApp = Await AppDokusAktualisierenAsync(pbolShowInfoPanel)
                Case UserControls.ucSelreVex.AppFilter.Zeit
                    lbolApp = Await AppZeitenAktualisierenAsync(pbolShowInfoPanel)
                Case UserControls.ucSelreVex.AppFilter.Photo
                    ' When the photo feature is licensed, no panel is requested, because the
                    ' target method then only refreshes the UI and returns without loading.
                    lbolApp = Await AppBilderAktualisierenAsync(pbolShowInfoPanel And Not Classes.AppSettings.CodexAppProPhotoAppLizenziert)
                Case UserControls.ucSelreVex.AppFilter.Dach
                    lbolApp = Await AppProjekteAktualisierenAsync(pbolShowInfoPanel)
                ' An unknown filter value yields False without loading anything.
                Case Else
                    Return False
            End Select

            Return lbolApp

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function


    Private Async Function AppBilderAktualisierenAsync(ByVal pbolShowInfoPanel As Boolean) As Task(Of Boolean)
        If pbolShowInfoPanel Then Me.InfoPanel("Bitte etwas Geduld, importierte Bilder werden geladen...", True)

        Try
            ' The licensed path skips the import load entirely and reports success; the Finally
            ' still runs.
            If Classes.AppSettings.CodexAppProPhotoAppLizenziert Then
                UIAktualisierenCodexAppProBilder()
                Return True
            End If

            Dim lstrErrMsg As String
            Dim larrImportBilder As Classes.ImportBilder

            lstrErrMsg = ""

            Dim clsDS As New Classes.DataSource
            larrImportBilder = Await Task.Run(Function() clsDS.ImportBilderLaden(lstrErrMsg))

            UIAktualisierenAppBilder(larrImportBilder)


            ' Unlike the absence loader, this error dialog is always shown, because this method
            ' has no switch to suppress it.
            If Not String.IsNullOrEmpty(lstrErrMsg) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg("Die importierten Bilder konnten nicht (vollständig) geladen werden.",
                                               "Fehlermeldung",
                                               "Die importierten Bilder konnten nicht (vollständig) geladen werden." & vbNewLine & vbNewLine & lstrErrMsg,
                                               "Details",
                                               MessageBoxButton.OK,
                                               MessageBoxImage.Error,
                                               MessageBoxResult.None)

                Return False
            End If

            Return True

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "Die importierten Bilder konnten nicht (vollständig) geladen werden.", MessageBoxButton.OK)
            Return False

        Finally
            If pbolShowInfoPanel Then Me.InfoPanel(String.Empty, False)
        End Try
    End Function


#End Region


End Class

End Namespace
