' Lets the user pick from a list of downloaded documents, preview one and hand the chosen ones on
' for import. The constructor keeps the list, and ContentRendered binds it to the grid through
' InitControls. The select-all toggle and double-click preview work on that grid. OK sends the
' selected items through SynchroData booking, an optional module-gated hand-over to DokuMan and
' flag updates, collecting errors into Protokoll for the caller. Cancel only closes.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

Imports DataObjects
Imports Common.VB.Dialogs
Imports Common.VB.Classes

Partial Public Class DokuDownloadView

#Region "Declarations"

    ''' <summary>
    ''' List given to the constructor; InitControls binds it as the grid's ItemsSource, and the
    ''' other handlers cast it back.
    ''' </summary>
    Private _DokumenteDownload As List(Of Dokument)
    Private _Protokoll As String

#End Region 'Declarations

#Region "Properties"

    ''' <summary>
    ''' Protocol text built by the OK path; empty after Cancel, so the caller can read it once the
    ''' window has closed.
    ''' </summary>
    Public Property Protokoll As String
        Get
            Return _Protokoll
        End Get
        Set(value As String)
            _Protokoll = value
        End Set
    End Property

#End Region 'Properties

#Region "Eventhandler"

    ''' <summary>
    ''' Clears the viewer's document so no file stays attached to it when the window closes.
    ''' </summary>
    Private Sub Evt_DokuDownloadView_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            'Abschalten von evt. aktivem DocumentViewer
            docvwDocViewer.Document = String.Empty


        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Binds the grid only after the window has rendered, so the wait cursor is visible during
    ''' binding.
    ''' </summary>
    Private Sub Evt_DokuDownload_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try

            Call InitControls()

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub Evt_hypSelectAll_Click(sender As Object, e As Windows.RoutedEventArgs)

        ' A Static local keeps its value between clicks on this window, so clicks alternate
        ' between selecting and clearing. The first click selects.
        Static blnSelectAll As Boolean = False

        Try

            Me.Cursor = Cursors.Wait

            blnSelectAll = Not blnSelectAll

            For Each ldocDokument As Dokument In CType(radgrdDokumente.ItemsSource, List(Of Dokument))

                ' Items with Download False are always deselected, so neither state of the toggle
                ' selects them.
                If Not ldocDokument.Download Then

                    ldocDokument.IsSelected = False

                Else

                    ldocDokument.IsSelected = blnSelectAll

                End If

            Next

            ' Rebind makes the grid show the IsSelected values changed directly on the items.
            radgrdDokumente.Rebind()

            Me.Cursor = Nothing

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub Evt_radbtnOKCancel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles radbtnOK.Click, radbtnCancel.Click

        Try

            ' Cancel skips this whole block and just closes. OK with no selection shows a message
            ' and returns without closing.
            If sender Is radbtnOK Then

                Dim ldocDokumente As List(Of Dokument) = CType(radgrdDokumente.ItemsSource, List(Of Dokument)).FindAll(Function(fc) fc.IsSelected = True)

                If ldocDokumente.Count > 0 Then

                    Dim lstrMessageText As String = String.Empty

                    Dim lstrProtokoll As String = String.Empty

                    'DokuMan-Version aus Configfile lesen:
                    If AppSettings.mdbVersion = 0.00 Then

                        Dim lstrDBVersion As String = IniFileHelper.ReadFromIni("Version", "mdbVersion", "", AppSettings.VelvelorPathServer & "calsavex.ini").Trim

                        ' Reset before parsing, so unreadable or empty text leaves 0 and the ini
                        ' file is read again on the next OK.
                        AppSettings.mdbVersion = 0.00

                        If lstrDBVersion <> String.Empty Then

                            Try

                                If lstrDBVersion.Contains(".") Then

                                    ' Major times ten plus the text after the dot. "2.5" gives 25,
                                    ' and "3" on the next branch gives 30. A value CInt rejects is
                                    ' swallowed by the empty Catch.
                                    AppSettings.mdbVersion = CInt(lstrDBVersion.Substring(0, lstrDBVersion.IndexOf("."))) * 10 + CInt(lstrDBVersion.Substring(lstrDBVersion.IndexOf(".") + 1))

                                Else

                                    AppSettings.mdbVersion = CInt(lstrDBVersion) * 10

                                End If

                            Catch ex As Exception

                            End Try

                        End If

                    End If


                    ' Receives the IDs of processed documents: the same list object is passed to
                    ' SetDataTätigkeiten and extended below, then handed to
                    ' SetDataDokumentAktualisierung.
                    Dim llngRecNo As New List(Of Long)

                    Call SynchroData.SetDataTätigkeiten(ldocDokumente, lstrMessageText, lstrProtokoll, llngRecNo) 'Buchungsdaten


                    ' The DokuMan hand-over only runs when the module check passes and the booking
                    ' step reported no message.
                    If AppSettings.Lizenzierung.IstModulAktiviert(1500) AndAlso lstrMessageText = String.Empty Then

                        AppSettings.ProjekteStamm = SynchroData.GetDataProjekte

                        'Dokument (Scan) in BELEGE übergeben...
                        lstrMessageText = ""

                        For Each ldocDokument As Dokument In ldocDokumente

                            ' Matches on both PrjNr and Reparatur. A missing project falls back to
                            ' a new Projekt so the KundeNr reads below have an object.
                            Dim lprjProjekt As Projekt = AppSettings.ProjekteStamm.Find(Function(p) p.PrjNr = ldocDokument.PrjNr And p.Reparatur = ldocDokument.Reparatur)
                            lprjProjekt = If(lprjProjekt, New Projekt)

                            ' The project reference is "R" or "P" plus PrjNr (Reparatur True and
                            ' "4711" give "R4711"), or empty without a number. The first character
                            ' of KundeNr picks which one of five slots gets the rest: "K123" puts
                            ' "123" in the first, and the others stay empty.
                            AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr, ldocDokument.FullDokuName, "I60", "Dokument aus DokuApp", ldocDokument.Bezeichnung, "", If(String.IsNullOrEmpty(ldocDokument.PrjNr), "", If(ldocDokument.Reparatur, "R", "P") & ldocDokument.PrjNr), If(Strings.Left(lprjProjekt.KundeNr, 1) = "K", Mid(lprjProjekt.KundeNr, 2), ""), If(Strings.Left(lprjProjekt.KundeNr, 1) = "L", Mid(lprjProjekt.KundeNr, 2), ""), If(Strings.Left(lprjProjekt.KundeNr, 1) = "A", Mid(lprjProjekt.KundeNr, 2), ""), If(Strings.Left(lprjProjekt.KundeNr, 1) = "I", Mid(lprjProjekt.KundeNr, 2), ""), If(Strings.Left(lprjProjekt.KundeNr, 1) = "S", Mid(lprjProjekt.KundeNr, 2), ""), "", "", ldocDokument.ExportDatum, "", "", "", "", "")

                            ' DokuMan reports failures through LastError instead of throwing. Each
                            ' one adds a line, and only documents without an error get their ID
                            ' recorded, once each.
                            If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then

                                lstrMessageText &= AppSettings.DokuMan.LastError & vbNewLine

                            Else

                                If Not llngRecNo.Contains(ldocDokument.ID_Dokument) Then llngRecNo.Add(ldocDokument.ID_Dokument)

                            End If

                        Next

                    End If

                    'Setzen des Flags für durchgeführte Import AnlageZu ProjektNr
                    Call SynchroData.SetDataDokumentAktualisierung(llngRecNo, False)

                    ' On any error, the text goes both into the protocol and into a message box,
                    ' and SetDataImportInfoDokus is skipped for the whole selection.
                    If Not String.IsNullOrEmpty(lstrMessageText) Then

                        Dim lstrTempProtokoll As String = "Folgende Fehler sind bei der Übernahme der Dokumente aufgetreten:" & vbNewLine & lstrMessageText

                        lstrProtokoll &= vbNewLine & lstrTempProtokoll

                        MessageBox.Show("Folgende Fehler sind bei der Übernahme der Dokumente aufgetreten:" & vbNewLine & lstrMessageText, "Fehler bei der Übernahme der Dokumente...", MessageBoxButton.OK, MessageBoxImage.Asterisk)

                    Else

                        Call SynchroData.SetDataImportInfoDokus(ldocDokumente)

                    End If

                    Protokoll = lstrProtokoll

                Else

                    MessageBox.Show("Aktuell sind keine Dokumente ausgewählt.", "Dokumente übernehmen", MessageBoxButton.OK, MessageBoxImage.Asterisk)

                    Exit Sub

                End If

            End If

            Me.Close()

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub Evt_radgrdDokumente_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles radgrdDokumente.MouseDoubleClick

        Try

            ' Only the first selected row is previewed.
            If Not IsNothing(radgrdDokumente.SelectedItems) AndAlso radgrdDokumente.SelectedItems.Count > 0 Then

                Dim ldocDoku As Dokument = radgrdDokumente.SelectedItems(0)

                ' A file missing locally means its download failed, so the item's DownloadInfo is
                ' shown instead.
                If Not System.IO.File.Exists(ldocDoku.FullDokuName) Then

                    MessageBox.Show("Dokument: " & ldocDoku.DokuName & " konnte nicht heruntergeladen werden." & vbNewLine & "Fehlermeldung: " & ldocDoku.DownloadInfo, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Asterisk)

                Else

                    docvwDocViewer.Document = ldocDoku.FullDokuName

                End If

            End If

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

#End Region 'Eventhandler

#Region "Constructor"

    Public Sub New(ByVal pDokumenteDownload As List(Of Dokument))


        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.

        Me._DokumenteDownload = pDokumenteDownload

    End Sub

#End Region 'Constructor

#Region "Methods"

    ''' <summary>
    ''' Any binding error is reported, and Finally always restores the cursor.
    ''' </summary>
    Private Sub InitControls()

        Try

            Me.Cursor = Cursors.Wait

            radgrdDokumente.ItemsSource = _DokumenteDownload

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally

            Me.Cursor = Nothing

        End Try

    End Sub

#End Region 'Methods

End Class
