' Toolbar handlers for the main window: printing a photo documentation, selecting all entries,
' importing files into the active archive member, and starting the edit of a call or activity
' entry. Each handler branches on AppSettings.ActitveBereich and works on the user control shown
' for that area. Printing builds a DruckParamBildDoku model from the selected photos and wraps it
' in DruckParamBildDokuViewModel and then DruckParameterViewModel. It shows the DruckParameter
' dialog and prints only after the user confirms it. Every handler catches its exceptions and
' shows them through CdMsgBox.ShowErr instead of letting them reach the caller.
Option Explicit On
Option Infer On

Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports WinArchivData
Imports CommonWinArchiv.Classes
Imports CommonWinArchiv.ViewModels
Imports CommonWinArchiv.Views

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Members"


#End Region


#Region "Toolbar-Events"
    ''' <summary>
    ''' Only the Bilder area creates a print view model. In every other area
    ''' tmpDruckParameterViewModel stays Nothing, and the method returns at the IsNothing check
    ''' without opening a dialog.
    ''' </summary>
    Private Sub ToolbarPrint()
        Try

            Dim tmpDruckParameterViewModel As DruckParameterViewModel = Nothing

            If AppSettings.ActitveBereich = GlobalSettings.BereichDetail.Bilder Then
                ' An empty photo selection stops here with a hint, before any database access
                ' takes place.
                If _PhotoViewer.VM.SelektiertePhotos.Count = 0 Then
                    MessageBox.Show("Bitte wählen Sie die zu druckenden Bilder aus.", "Überprüfung der Druck-Einstellungen", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return
                Else
                    ' Both values start empty. If a project or repair number is set but the lookup
                    ' finds no matching entry, printing still goes ahead with an empty number and
                    ' search term.
                    Dim prjNr As String = ""
                    Dim prjSuchbegriff As String = ""

                    ' A set PrjRepNr means the header data comes from the project or repair list
                    ' of the active customer, supplier or prospect. Otherwise the selected
                    ' customer's number and Name1 are used.
                    If Not String.IsNullOrEmpty(AppSettings.ActiveMember.PrjRepNr) Then

                        Dim errmsg As String = ""
                        Dim KundeProjekte As List(Of KundeProjekte) = Nothing

                        ' If neither the Projekt nor the Reparatur flag is set, KundeProjekte
                        ' stays Nothing and the lookup below is skipped.
                        If AppSettings.ActiveMember.Projekt Then
                            KundeProjekte = WinArchivData.ProjektData.GetDataProjekteKundeLieferantInteressent(AppSettings.KundeLieferantInteressentNr, AppSettings.KundeLieferantInteressent, errmsg)
                        ElseIf AppSettings.ActiveMember.Reparatur Then
                            KundeProjekte = WinArchivData.ProjektData.GetDataReparaturKunde(AppSettings.KundeLieferantInteressentNr, AppSettings.KundeLieferantInteressent, errmsg)
                        End If


                        ' A non-empty errmsg after the lookup aborts printing. The error dialog
                        ' shows the database text under "Details".
                        If Not String.IsNullOrEmpty(errmsg) Then
                            Dim msg As String = "Fehler beim Lesen der Projekt-Daten aus der Datenbank"
                            Common.VB.Dialogs.CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errmsg, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
                            Return
                        End If


                        If Not IsNothing(KundeProjekte) Then
                            ' FirstOrDefault takes the first entry whose PrjNr equals the active
                            ' PrjRepNr, so any later duplicates are ignored.
                            Dim currentKundeProjekt = KundeProjekte.FirstOrDefault(Function(p) p.PrjNr = AppSettings.ActiveMember.PrjRepNr)
                            If Not IsNothing(currentKundeProjekt) Then
                                prjNr = currentKundeProjekt.PrjNr
                                prjSuchbegriff = currentKundeProjekt.PrjSuchbegriff

                            End If

                        End If


                    Else
                        'Kunde wurde ausgewählt
                        prjNr = AppSettings.Kunde.KundenNr
                        prjSuchbegriff = AppSettings.Kunde.Name1
                    End If

                    ' Each selected photo becomes a dictionary keyed by the string literals
                    ' ImageFilePath, Note and RecordDate, in the order of SelektiertePhotos. For
                    ' example, two selected photos give a Photos list of two dictionaries, so
                    ' renaming a key changes what the print model receives.
                    Dim model As New CommonWinArchiv.Classes.DruckParamBildDoku With {
                        .Nr = prjNr,
                        .Suchbegriff = prjSuchbegriff,
                        .Photos = _PhotoViewer.VM.SelektiertePhotos.Select(Function(di) New Dictionary(Of String, Object) From {
                            {"ImageFilePath", di.FullName},
                            {"Note", di.Note},
                            {"RecordDate", di.RecordTime}
                        }).ToList()
                    }

                    ' The header text file is expected in the active member's folder. For example,
                    ' FullPath "D:\Archiv\P1" gives "D:\Archiv\P1\BildDokuKopftext.rtf".
                    Dim kopfText As String = $"{AppSettings.ActiveMember.FullPath}\BildDokuKopftext.rtf"

                    Dim vm = New CommonWinArchiv.ViewModels.DruckParamBildDokuViewModel(model, kopfText, AppSettings.VelvelorPfadClient)
                    tmpDruckParameterViewModel = New DruckParameterViewModel("Bilder-Dokumentation", AppSettings.DruckListen, vm)

                End If
            End If

            If IsNothing(tmpDruckParameterViewModel) Then
                Return
            End If

            Dim tmpDruckParameter = New DruckParameter() With {
                    .DataContext = tmpDruckParameterViewModel
                }

            ' ShowDialog returns a Nullable(Of Boolean), and Nullable.Equals with True treats both
            ' False and Nothing as a cancel.
            If Not Nullable.Equals(tmpDruckParameter.ShowDialog(), True) Then
                Return
            End If

            ' The chosen report files are saved before printing, so the selection is kept even if
            ' Drucken throws and the catch shows the error.
            AppSettings.DruckListen.SaveSelectedReportFiles(AppSettings.UserSettings, "DruckParameter")
            tmpDruckParameterViewModel.DruckParam.Model.Drucken(tmpDruckParameterViewModel.DruckListen.SelectedReportFile.ReportFilePath)


        Catch ex As Exception
            ' Errors are only displayed, not rethrown, so the toolbar action simply ends.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

        End Try


    End Sub

    ''' <summary>
    ''' Tile-view areas and Bilder always mark every item. The grid areas toggle instead: when
    ''' everything is already selected, the selection is cleared.
    ''' </summary>
    Private Sub ToolbarSelectAll()
        Try

            Select Case AppSettings.ActitveBereich
                Case GlobalSettings.BereichDetail.Notizen, 'Notiz-Dokumente
                     GlobalSettings.BereichDetail.CAD 'CAD-Dokumente
                    For Each _oItem As RadTileViewItem In _DokumentUserCtrl.radtivDokumente.Items
                        Dim tmp As Boolean = _oItem.IsSelected
                        _oItem.IsSelected = True
                        tmp = _oItem.IsSelected
                    Next

                Case GlobalSettings.BereichDetail.Bilder
                    ' ToList takes a snapshot of the photo collection to iterate with ForEach, and
                    ' each entry's IsSelected is then set to True.
                    Dim vmBilder As List(Of DocuInfo) = _PhotoViewer.VM.Photos.ToList
                    vmBilder.ForEach(Sub(vm)
                                         vm.IsSelected = True
                                     End Sub)

                Case GlobalSettings.BereichDetail.Briefe,       ' Briefe
                      GlobalSettings.BereichDetail.KategorienDokument, ' Dokumente
                      GlobalSettings.BereichDetail.SprachNotizen 'Sprachnotizen
                    ' For these three areas the code assumes ActiveUserCtrl is a DocuInfoUserCtrl.
                    ' Any other control makes the conversion fail, and the catch reports it.
                    Dim _DocuInfoUserCtrl As DocuInfoUserCtrl = ActiveUserCtrl
                    ' Toggle example: with 5 rows and 5 selected, everything is unselected, but
                    ' with 3 selected all rows get selected. An empty grid compares 0 = 0 and so
                    ' calls UnselectAll.
                    If _DocuInfoUserCtrl.radgrdDocuInfos.SelectedItems.Count = _DocuInfoUserCtrl.radgrdDocuInfos.Items.Count Then
                        ' alle gewählten Markierungen aufheben
                        _DocuInfoUserCtrl.radgrdDocuInfos.UnselectAll()
                    Else
                        ' alle markieren
                        _DocuInfoUserCtrl.radgrdDocuInfos.SelectAll()
                    End If

                Case GlobalSettings.BereichDetail.Mails
                    ' Same toggle rule as the document grid, applied to the mail grid.
                    If _MailUserCtrl.radgrdMails.SelectedItems.Count = _MailUserCtrl.radgrdMails.Items.Count Then
                        ' alle gewählten Markierungen aufheben
                        _MailUserCtrl.radgrdMails.UnselectAll()
                    Else
                        ' alle markieren
                        _MailUserCtrl.radgrdMails.SelectAll()
                    End If


                Case GlobalSettings.BereichDetail.Bautagebücher
                    For Each _oItem As RadTileViewItem In _DokumentUserCtrl.radtivDokumente.Items
                        Dim tmp As Boolean = _oItem.IsSelected
                        _oItem.IsSelected = True
                        tmp = _oItem.IsSelected
                    Next

                Case GlobalSettings.BereichDetail.PrjRepDokumente
                    For Each _oItem As RadTileViewItem In _DokumentUserCtrl.radtivDokumente.Items
                        Dim tmp As Boolean = _oItem.IsSelected
                        _oItem.IsSelected = True
                        tmp = _oItem.IsSelected
                    Next

            End Select

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

        End Try


    End Sub

    ''' <summary>
    ''' The tree node of the active member is looked up first, so that its object count can be
    ''' refreshed once the files have been imported.
    ''' </summary>
    Private Sub ToolbarZuordnen()
        Try

            Dim parentNode As RadTreeViewItem
            parentNode = GetTreeViewItemFromArchivMember(AppSettings.ActiveMember)

            Select Case AppSettings.ActitveBereich
                Case GlobalSettings.BereichDetail.Bilder 'Bilder
                    Dim _FileOpen As New Microsoft.Win32.OpenFileDialog
                    _FileOpen.Multiselect = True
                    _FileOpen.Title = "Auswahl Bilder..."
                    _FileOpen.Filter = "Bilddateien (*.jpg, *.jpeg, *.png, *.bmp)|*.jpg;*.jpeg;*.png;*.bmp"
                    ' The = True comparison on the Nullable result also treats a dialog closed
                    ' without choice as a cancel, so no files are moved.
                    If _FileOpen.ShowDialog = True Then
                        ' FileNames holds full paths and SafeFileNames holds bare names in the
                        ' same order, so index i of both arrays refers to the same file. Only the
                        ' Bilder area also calls ActionBilder afterwards with the member and its
                        ' tree node.
                        MoveBilder(_FileOpen.FileNames, _FileOpen.SafeFileNames)
                        ActionBilder(AppSettings.ActiveMember, parentNode)
                    End If
                    _FileOpen = Nothing

                Case GlobalSettings.BereichDetail.Notizen 'Notizen
                    Dim _FileOpen As New Microsoft.Win32.OpenFileDialog
                    _FileOpen.Multiselect = True
                    _FileOpen.Title = "Auswahl Journal..."
                    _FileOpen.Filter = "Journal (*.one, *.ant, *.jnt)|*.one;*.ant;*.jnt"
                    If _FileOpen.ShowDialog = True Then
                        MoveNotizen(_FileOpen.FileNames, _FileOpen.SafeFileNames)
                    End If
                    _FileOpen = Nothing

                Case GlobalSettings.BereichDetail.Briefe 'Briefe
                    Dim _FileOpen As New Microsoft.Win32.OpenFileDialog
                    _FileOpen.Multiselect = True
                    _FileOpen.Title = "Auswahl Briefe..."
                    _FileOpen.Filter = "Dokumente (*.doc, *.docx, *.pdf, *.rtf)|*.doc;*.docx;*.pdf;*.rtf"
                    If _FileOpen.ShowDialog = True Then
                        MoveBriefe(_FileOpen.FileNames, _FileOpen.SafeFileNames)
                    End If
                    _FileOpen = Nothing

                Case GlobalSettings.BereichDetail.SprachNotizen 'Sprachnotizen
                    Dim _FileOpen As New Microsoft.Win32.OpenFileDialog
                    _FileOpen.Multiselect = True
                    _FileOpen.Title = "Auswahl Sprachnotizen..."
                    _FileOpen.Filter = "Sound (*.wma, *.mp3)|*.wma;*.mp3"
                    If _FileOpen.ShowDialog = True Then
                        MoveSprachnotizen(_FileOpen.FileNames, _FileOpen.SafeFileNames)
                    End If
                    _FileOpen = Nothing

                Case GlobalSettings.BereichDetail.KategorienDokument 'Dokumente
                    Dim _FileOpen As New Microsoft.Win32.OpenFileDialog
                    _FileOpen.Multiselect = True
                    _FileOpen.Title = "Auswahl Dokumente..."
                    ' Documents accept any file type, while the other areas restrict the dialog to
                    ' their own extensions.
                    _FileOpen.Filter = "Alle Dateien (*.*)|*.*"
                    If _FileOpen.ShowDialog = True Then
                        MoveKategorien(_FileOpen.FileNames, _FileOpen.SafeFileNames)
                    End If
                    _FileOpen = Nothing

                ' Mails cannot be imported here, so this area falls straight through to the count
                ' refresh.
                Case GlobalSettings.BereichDetail.Mails 'Mails

                Case GlobalSettings.BereichDetail.CAD 'CAD-Zeichnungen
                    Dim _FileOpen As New Microsoft.Win32.OpenFileDialog
                    _FileOpen.Multiselect = True
                    _FileOpen.Title = "Auswahl CAD-Zeichnungen..."
                    _FileOpen.Filter = "CAD-Zeichnungen (*.cdc, *.cad)|*.cdc;*.cad"
                    If _FileOpen.ShowDialog = True Then
                        ' CAD drawings go through CopyCAD, while the other areas use their Move
                        ' helpers.
                        CopyCAD(_FileOpen.FileNames, _FileOpen.SafeFileNames)
                    End If
                    _FileOpen = Nothing

            End Select

            ' The count refresh runs for every area, including a cancelled dialog and Mails, so
            ' the tree always reflects the current file system.
            RefreshAnzahlObjekteFromFileSystem(parentNode)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

        End Try


    End Sub


    ''' <summary>
    ''' Nothing is edited in this method itself. It checks the selection and raises an event for the
    ''' selected entry, which the subscribed handler then processes.
    ''' </summary>
    Private Sub ToolbarÄndern()
        Try
            Select Case AppSettings.ActitveBereich
                Case GlobalSettings.BereichDetail.TelefonNotizen
                    ' ItemsSource is cast to the list type used for this area. If it is Nothing or
                    ' another type, the resulting exception ends up in the catch, and an empty
                    ' list silently does nothing.
                    If CType(_TelefonatUserCtrl.radgrdTelefonate.ItemsSource, List(Of Common.VB.Data.Entities.Anrufliste)).Count > 0 Then
                        If IsNothing(_TelefonatUserCtrl.radgrdTelefonate.SelectedItem) Then
                            MessageBox.Show("Bitte markieren Sie innerhalb der Auflistung den Anruf der bearbeitet werden soll.", "Anruf ändern...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Else
                            'Die Daten der Kunden-Anrufliste sollen eingesehen, editiert bzw. eine Notiz erfasst werden
                            RaiseEvent EventTTelefonatEdit(Me, System.EventArgs.Empty)
                        End If

                    End If

                Case GlobalSettings.BereichDetail.Besuche
                    ' Same pattern for visits: a non-empty list without a selected row only shows
                    ' a hint.
                    If CType(_BesuchUserCtrl.radgrdBesuche.ItemsSource, List(Of WinArchivData.Tätigkeit)).Count > 0 Then
                        If IsNothing(_BesuchUserCtrl.radgrdBesuche.SelectedItem) Then
                            MessageBox.Show("Bitte markieren Sie innerhalb der Auflistung die Tätigkeit die bearbeitet werden soll.", "Tätigkeit ändern...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Else
                            RaiseEvent EventTätigkeitBesuchEdit(Me, System.EventArgs.Empty)
                        End If

                    End If

                Case GlobalSettings.BereichDetail.KategorienTaetigkeit
                    ' Category activities use the same Tätigkeit list type and hint text as
                    ' visits, but raise their own edit event.
                    If CType(_KategorieTatUserCtrl.radgrdKategorieTat.ItemsSource, List(Of WinArchivData.Tätigkeit)).Count > 0 Then
                        If IsNothing(_KategorieTatUserCtrl.radgrdKategorieTat.SelectedItem) Then
                            MessageBox.Show("Bitte markieren Sie innerhalb der Auflistung die Tätigkeit die bearbeitet werden soll.", "Tätigkeit ändern...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Else
                            RaiseEvent EventTätigkeitKategorieTatEdit(Me, System.EventArgs.Empty)
                        End If

                    End If

            End Select

        Catch ex As Exception
            ' Exceptions from the casts or from the event handlers are shown here and not passed
            ' on.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

        End Try


    End Sub

#End Region


#Region "Members"

#End Region


End Class
