' A WPF user control for reading mails from a chosen Outlook folder and filing them to the current
' archive member. The folder combo box is filled from the database and the date pickers are
' preset. MailsAbrufen then loads the folder's mails in a date range and an optional text filter
' into radgrdMailsOutlook. Dragging those rows onto radgrdMails, or the MailImportCompleted event
' of the shared AppSettings.MailAutoImport, adds filed mail files to radgrdMails. Both grids drive
' an HTML preview in a web browser control, and radgrdMails keeps its column layout through the
' ViewStateManager.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports CommonWinArchiv
Imports CommonWinArchiv.Classes
Imports CommonWinArchiv.Views
Imports Microsoft.Office.Interop
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.DragDrop.Behaviors
Imports WinArchivData

Namespace UserControls

  Partial Public Class MailUserCtrl

    ''' <summary>
    ''' Upper limit for one manual filing run in MailsZuordnen; a larger selection is cleared and
    ''' nothing is filed.
    ''' </summary>
    Private Const _MaxImportMails As Integer = 20
    ''' <summary>
    ''' Must be assigned through the ArchivMember property before mails are filed or imported. Its
    ''' Reparatur flag and PrjRepNr form the process key, and a missing member ends in an exception
    ''' shown by CdMsgBox.
    ''' </summary>
    Private _ArchivMember As ArchivMember
    Private _ViewStateManager As New Global.Common.VB.Classes.ViewStateManager.ViewStateManager

    Public WriteOnly Property ArchivMember As ArchivMember
      Set
        _ArchivMember = Value
      End Set
    End Property

    Public ReadOnly Property ViewStateManager As Global.Common.VB.Classes.ViewStateManager.ViewStateManager
      Get
        Return _ViewStateManager
      End Get
    End Property

    ''' <summary>
    ''' The runtime type name, passed as the window key when the grid view state is registered, so
    ''' the stored layout is tied to this control type.
    ''' </summary>
    Public ReadOnly Property WindowName As String
      Get
        Return Me.GetType.Name
      End Get
    End Property

    Private Sub Evt_hypOrdner_Click(sender As Object, e As RoutedEventArgs) Handles hypOrdner.Click
      PostfaecherAuswaehlen()
    End Sub

    ''' <summary>
    ''' Runs when the shared MailAutoImport finishes a filing run. It shows the result message,
    ''' raises an error dialog for critical or folder-not-found results, and appends each imported
    ''' mail to radgrdMails.
    ''' </summary>
    Private Sub Evt_MailAutoImport_MailImportCompleted(pResult As MailImportResult)

      Try

        If Not String.IsNullOrEmpty(pResult.Message) Then

          lblInfo.Content = pResult.Message
          stpInfo.Visibility = Windows.Visibility.Visible

          ' The dialog text is the Details alone, unless Details is non-empty and differs from
          ' Message; then it is Message, a blank line and Details.
          If (pResult.ErrorCode = EnumErrorCode.CriticalError Or pResult.ErrorCode = EnumErrorCode.ImportFolderNotFound) Then
            Dim lstrMsg As String = pResult.Details
            If Not String.IsNullOrEmpty(pResult.Details) And Not String.Equals(pResult.Message, pResult.Details) Then
              lstrMsg = pResult.Message & vbNewLine & vbNewLine & pResult.Details
            End If
            CdMsgBox.ShowMsg(pResult.Message, "Fehlermeldung", lstrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
          End If

        End If

        If pResult.ImportedMails.Length > 0 Then
          ' The grid source is created lazily, and the cast below expects it to be a List(Of
          ' DocuInfo).
          If IsNothing(radgrdMails.ItemsSource) Then radgrdMails.ItemsSource = New List(Of DocuInfo)
          For Each mi In pResult.ImportedMails
            ' The file path is built from the same two keys MailsZuordnen passes when filing. For
            ' example, a non-repair member with PrjRepNr 1234 gives "P1234", and a repair member
            ' gives "R1234".
            Dim mailFilePath As String = MailAutoImportWinArchiv.GetMailFilePath(mi, AppSettings.KundeLieferantInteressent & AppSettings.KundeLieferantInteressentNr, If(_ArchivMember.Reparatur, "R", "P") & _ArchivMember.PrjRepNr)
            Dim di As DocuInfo = DocuInfo.CreateDocuInfo(GlobalSettings.BereichDetail.Mails, mailFilePath)
            CType(radgrdMails.ItemsSource, List(Of DocuInfo)).Add(di)
          Next
          ' Adding to the plain List does not notify the grid, so Rebind is needed to show the new
          ' rows.
          radgrdMails.Rebind()
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Evt_MailUserCtrl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

      ' A Static local in an instance method lives per instance. Loaded can fire again when the
      ' control re-enters the visual tree, but setup and view-state restore run only once.
      Static blnIsLoaded As Boolean = False

      Try
        If blnIsLoaded = False Then
          blnIsLoaded = True

          InitControls()
          ' The grid view state must be registered before RestoreViewState, or there is nothing to
          ' restore into radgrdMails.
          InitViewStateManager()

          ' ViewState wiederherstellen
          ViewStateManager.RestoreViewState(Me)
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

    End Sub

    ''' <summary>
    ''' Registered as the drag-completed handler for both grids and does nothing.
    ''' </summary>
    Public Sub Evt_OnDragCompleted(ByVal sender As Object, ByVal args As DragDropCompletedEventArgs)
    End Sub

    ''' <summary>
    ''' Shared drag start for both grids. The payload stores the dragged element's DataContext under
    ''' the key "DragData", which Evt_OnDrop reads back.
    ''' </summary>
    Private Sub Evt_OnDragInitialize(ByVal sender As Object, ByVal args As DragInitializeEventArgs)

      Try
        ' Allow the drag operation to execute.
        args.AllowedEffects = DragDropEffects.All

        ' Generate a generic payload
        Dim payload As IDragPayload = DragDropPayloadManager.GeneratePayload(Nothing)

        ' Associate the drag command and drag data with the payload - so the drop logic can look for it.
        payload.SetData("DragData", (CType(args.OriginalSource, FrameworkElement)).DataContext)

        ' Only Outlook rows get a caption, the mail subject followed by "..."; a drag from
        ' radgrdMails shows an empty template.
        Dim strSubject As String = ""

        If TypeOf args.OriginalSource Is GridViewRow Then
          If TypeOf (CType(args.OriginalSource, GridViewRow)).DataContext Is ViewModels.MailItemViewModel Then
            strSubject = CType(CType(args.OriginalSource, GridViewRow).DataContext, ViewModels.MailItemViewModel).Subject + "..."
          End If
        End If

        args.Data = payload
        ' Create a generic visual to be used as drag visual.
        args.DragVisual = New ContentControl() With {.Content = strSubject, .ContentTemplate = TryCast(LayoutRoot.Resources("TemplateDragObject"), DataTemplate)}
        args.AllowedEffects = DragDropEffects.All
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Registered only on radgrdMails. The name check keeps the filing tied to that grid.
    ''' </summary>
    Private Sub Evt_OnDrop(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragEventArgs)

      ' The data associated with the drop operation is retrieved with the help of DragDropPayloadManager 
      Dim rgv As RadGridView = TryCast(sender, RadGridView)

      If TypeOf sender Is RadGridView Then
        If CType(sender, RadGridView).Name = "radgrdMails" Then
          Dim payload As IDragPayload = DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")
          ' The mails that get filed are the current selection of radgrdMailsOutlook, not the data
          ' carried by the drag payload. Filing runs only when the payload comes from an Outlook row.
          If TypeOf payload Is ViewModels.MailItemViewModel Then
            MailsZuordnen()
          End If
          ' The drop is marked handled even when the payload is not an Outlook mail, so a row
          ' dragged within radgrdMails triggers nothing else.
          args.Handled = True
        End If
      End If

    End Sub

    Private Sub Evt_OnGiveFeedback(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
      args.SetCursor(Input.Cursors.Hand)
      args.Handled = True
    End Sub

    ''' <summary>
    ''' Runs the same checked fetch as pressing Enter in the filter box, but without the
    ''' three-character minimum.
    ''' </summary>
    Private Sub Evt_radbtnFilter_Click(sender As Object, e As RoutedEventArgs)
      Try

        StartMailsAbrufenAusFolder()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Evt_radbtnPostfächer_Click(sender As Object, e As RoutedEventArgs)
      PostfaecherAuswaehlen()
    End Sub

    ''' <summary>
    ''' Switching folders empties the Outlook grid and preview so mails of the previous folder are
    ''' not left on screen. FillMailFolderComboBox detaches this handler while it sets the
    ''' selection.
    ''' </summary>
    Private Sub Evt_radcboOrdner_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles radcboOrdner.SelectionChanged
      Try
        ClearContent()
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Previews the first selected Outlook mail; with no selection, or no preview file, the browser
    ''' is set to about:blank.
    ''' </summary>
    Private Sub Evt_radgrdMailsOutlook_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdMailsOutlook.SelectionChanged

      Try

        Dim lstrPreviewFile As String = "about:blank"

        If radgrdMailsOutlook.SelectedItems.Count > 0 Then
          Dim filePath As String = MailPreview.GetMailPreviewFile(CType(radgrdMailsOutlook.SelectedItems(0), ViewModels.MailItemViewModel).Model)
          If Not String.IsNullOrEmpty(filePath) Then
            lstrPreviewFile = Common.VB.Classes.PathHelper.FilePathToURL(filePath)
          End If
        End If

        wbrOutlook.Navigate(lstrPreviewFile)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Column order, column width and sort order of radgrdMails are each persisted at once through
    ''' the ViewStateManager.
    ''' </summary>
    Private Sub Evt_radgrdMails_ColumnReordered(sender As Object, e As GridViewColumnEventArgs) Handles radgrdMails.ColumnReordered
      Try
        ViewStateManager.StoreViewState(Me)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Evt_radgrdMails_ColumnWidthChanged(sender As Object, e As ColumnWidthChangedEventArgs) Handles radgrdMails.ColumnWidthChanged
      Try
        ViewStateManager.StoreViewState(Me)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Opens a filed mail with the shell's associated program. The upper-cased copy is used only
    ''' for the existence check and the ".MSG" test, and the original FullName is started.
    ''' </summary>
    Private Sub Evt_radgrdMails_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdMails.MouseDoubleClick

      Try
        Dim di As DocuInfo = TryCast(CType(sender, RadGridView).SelectedItem, DocuInfo)

        If Not IsNothing(di) Then
          Dim strFileName As String = di.FullName.Trim.ToUpper
          If IO.File.Exists(strFileName) AndAlso strFileName.Contains(".MSG") Then
            ' The Using disposes only the Process object; the started program keeps running.
            Using Proc As New Process
              With Proc
                .StartInfo.FileName = di.FullName
                .StartInfo.UseShellExecute = True
                .Start()
              End With
            End Using
          End If
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Unlike the Outlook grid, this previews the last item of a multi-selection and switches
    ''' radtabMails to its second tab.
    ''' </summary>
    Private Sub Evt_radgrdMails_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdMails.SelectionChanged

      Try

        Dim lstrPreviewFile As String = "about:blank"

        If radgrdMails.SelectedItems.Count > 0 Then
          ' die letzte Datei aus der Selection nehmen
          Dim filePath As String = MailPreview.GetMailPreviewFile(CType(radgrdMails.SelectedItems(radgrdMails.SelectedItems.Count - 1), DocuInfo).FullName)
          If Not String.IsNullOrEmpty(filePath) Then
            lstrPreviewFile = PathHelper.FilePathToURL(filePath)
          End If
          radtabMails.SelectedIndex = 1
        End If

        wbrMsgFile.Navigate(lstrPreviewFile)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Evt_radgrdMails_Sorted(sender As Object, e As GridViewSortedEventArgs) Handles radgrdMails.Sorted
      Try
        ViewStateManager.StoreViewState(Me)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub Evt_txtFilter_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFilter.KeyDown
      Try
        ' A search starts on Enter only with at least three non-blank characters; "ab" is ignored,
        ' while "abc" fetches.
        If e.Key = Windows.Input.Key.Return Then
          If CType(sender, TextBox).Text.Trim.Length >= 3 Then
            StartMailsAbrufenAusFolder()
          End If
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' The filter options panel is usable only while the filter text holds non-whitespace
    ''' characters.
    ''' </summary>
    Private Sub Evt_txtFilter_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFilter.TextChanged
      Try
        ' FilterPanel deaktivieren
        If String.IsNullOrEmpty(txtFilter.Text.Trim) Then
          stpFilter.IsEnabled = False
        Else
          stpFilter.IsEnabled = True
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Both grids can start a drag, but only radgrdMails gets a drop handler, so mails move from
    ''' the Outlook grid into the filed-mail grid.
    ''' </summary>
    Private Sub AddDragDropHandler()
      Try

        ' Drag And Drop Zugriff auf Mails in RadGridViews
        DragDropManager.AddDragInitializeHandler(radgrdMails, AddressOf Evt_OnDragInitialize)
        DragDropManager.AddGiveFeedbackHandler(radgrdMails, AddressOf Evt_OnGiveFeedback)
        DragDropManager.AddDragDropCompletedHandler(radgrdMails, AddressOf Evt_OnDragCompleted)
        DragDropManager.AddDropHandler(radgrdMails, AddressOf Evt_OnDrop)

        DragDropManager.AddDragInitializeHandler(radgrdMailsOutlook, AddressOf Evt_OnDragInitialize)
        DragDropManager.AddGiveFeedbackHandler(radgrdMailsOutlook, AddressOf Evt_OnGiveFeedback)
        DragDropManager.AddDragDropCompletedHandler(radgrdMailsOutlook, AddressOf Evt_OnDragCompleted)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

    End Sub

    ''' <summary>
    ''' Setting ItemsSource to Nothing and rebinding empties the Outlook grid before the preview is
    ''' reset.
    ''' </summary>
    Private Sub ClearContent()
      Try
        With Me.radgrdMailsOutlook
          .ItemsSource = Nothing
          .Rebind()
        End With
        Me.wbrOutlook.Navigate("about:blank")

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Public Sub ClearMsgFilePreview()
      Try
        wbrMsgFile.Navigate("about:blank")

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Fills the folder combo box with the current user's folders that are marked for display,
    ''' sorted by name. The default folder is preselected, otherwise the first one.
    ''' </summary>
    Private Sub FillMailFolderComboBox()

      Try
        Cursor = Input.Cursors.Wait

        Dim mod_MailOrdnerRepository As New MailOrdnerRepository(AppSettings.DataAccess)
        Dim rgvMailOrdner As List(Of MailOrdner)

        Dim strError As String = ""
        ' The repository reports failure through strError instead of an exception; a non-empty
        ' value aborts here, and the Finally block still resets the cursor.
        rgvMailOrdner = mod_MailOrdnerRepository.GetListByComputerUser(AppSettings.ComputerUser, AppSettings.MailUeberwachungBenutzerSpez, strError)

        If Not String.IsNullOrEmpty(strError) Then
          Dim strMsg As String = "Fehler beim Lesen der Mail-Ordner aus der Datenbank"
          CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbNewLine + vbNewLine & strError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
          Exit Sub
        End If

        rgvMailOrdner = (From mo In rgvMailOrdner Where mo.Anzeigen).ToList
        rgvMailOrdner = (From mo In rgvMailOrdner Order By mo.OrdnerName).ToList

        ' With no folders, the hyperlink to folder selection replaces the combo box, so the user
        ' has a way to pick mailboxes.
        lblOrdnerHyperlink.Visibility = If(rgvMailOrdner.Count = 0, Visibility.Visible, Visibility.Hidden)
        radcboOrdner.Visibility = If(rgvMailOrdner.Count > 0, Visibility.Visible, Visibility.Hidden)

        With radcboOrdner
          ' Setting ItemsSource and SelectedItem would raise SelectionChanged and call
          ' ClearContent, so the handler is detached for these assignments and reattached after.
          RemoveHandler radcboOrdner.SelectionChanged, AddressOf Evt_radcboOrdner_SelectionChanged
          .DisplayMemberPath = "OrdnerName"
          .ItemsSource = rgvMailOrdner
          .SelectedItem = (From mo In rgvMailOrdner Where mo.DefaultOrdner).FirstOrDefault
          If IsNothing(.SelectedItem) Then
            .SelectedItem = rgvMailOrdner.FirstOrDefault
          End If
          AddHandler radcboOrdner.SelectionChanged, AddressOf Evt_radcboOrdner_SelectionChanged
        End With

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Finally
        Cursor = Nothing
      End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the wait overlay with the given text and then pumps the dispatcher once.
    ''' </summary>
    Public Sub InfoPanel(pstrInfoText As String, Optional pbolActivate As Boolean = True)

      With borWait
        .Visibility = If(pbolActivate, Visibility.Visible, Visibility.Collapsed)
        txbInfoText.Text = pstrInfoText
        ' Invoke at Background priority on the UI thread first lets pending higher-priority work
        ' such as layout and rendering run, so the overlay appears before the following blocking
        ' Outlook calls.
        .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText),
                           System.Windows.Threading.DispatcherPriority.Background, Nothing)
      End With
    End Sub

    Private Sub InitControls()
      Try
        ' MailAutoImport is shared through AppSettings; removing before adding keeps at most one
        ' subscription from this instance if setup runs again.
        RemoveHandler AppSettings.MailAutoImport.MailImportCompleted, AddressOf Evt_MailAutoImport_MailImportCompleted
        AddHandler AppSettings.MailAutoImport.MailImportCompleted, AddressOf Evt_MailAutoImport_MailImportCompleted
        FillMailFolderComboBox()

        ' The default search range covers the last three months up to today.
        raddtpDatumVon.SelectedDate = DateAdd(DateInterval.Month, -3, Date.Today)
        raddtpDatumBis.SelectedDate = Date.Today

        AddDragDropHandler()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Private Sub InitViewStateManager()
      Try
        ViewStateManager.ViewStates.Add(New RadGridViewViewState(Me.WindowName, Me.radgrdMails.Name, AppSettings.UserSettings))
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try

    End Sub

    ''' <summary>
    ''' Loads mails from the Outlook folder at the given path, restricted by the date pickers and
    ''' optionally by txtFilter. Callers must make sure both pickers hold a value, because .Value is
    ''' read directly.
    ''' </summary>
    Private Sub MailsAbrufen(pstrOutlookFolderPath As String)

      Me.Cursor = Input.Cursors.Wait

      Try

        ' Outlook-Folder zurückgeben
        Dim lstrInfo As String = "Bitte etwas Geduld"
        lstrInfo &= vbNewLine & "Verbindug zu Outlook wird aufgebaut..."
        InfoPanel(lstrInfo)

        Dim oFolder As Outlook.Folder = New OutlookHelper(Microsoft.Extensions.Logging.Abstractions.NullLogger.Instance).GetFolderByPath(pstrOutlookFolderPath)

        ' Exit Sub inside the Try still runs the Finally block, so the overlay is hidden and the
        ' cursor is reset.
        If IsNothing(oFolder) Then
          MessageBox.Show("Das Postfach " & pstrOutlookFolderPath & " wurde nicht gefunden.", "WinArchiv - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Exclamation)
          Exit Sub
        End If

        lstrInfo &= vbNewLine & "Mails aus dem Postfach " & oFolder.Name & " werden abgerufen..."
        InfoPanel(lstrInfo)

        Dim oItems As Outlook.Items = oFolder.Items

        ' Zeitraum als Kriterium
        Dim dateVon As Date = raddtpDatumVon.SelectedDate.Value
        ' One day is added so mails received on the end date fall inside the range; a range of 1
        ' to 10 March gets an upper bound of 11 March.
        Dim dateBis As Date = DateAdd(DateInterval.Day, 1, raddtpDatumBis.SelectedDate.Value)

        ' Outlook's Restrict filter gets the dates as day/month/year text built from DatePart
        ' values, without leading zeros.
        Dim ofilteredItems As Outlook.Items = oItems.Restrict("[ReceivedTime] >= '" & DatePart(DateInterval.Day, dateVon).ToString & "/" & DatePart(DateInterval.Month, dateVon).ToString & "/" & DatePart(DateInterval.Year, dateVon).ToString &
                                                              "' AND [ReceivedTime] <= '" & DatePart(DateInterval.Day, dateBis).ToString & "/" & DatePart(DateInterval.Month, dateBis).ToString & "/" & DatePart(DateInterval.Year, dateBis).ToString & "'")
        ' Sorting descending puts the newest mails first, so Items(0) below is the latest mail.
        ofilteredItems.Sort("[ReceivedTime]", True)

        ' kein Filterkriterium zuweisen; die gewünschten Mails werden per Code gesucht.

        Dim mailItems As New List(Of Outlook.MailItem)

        ' Folder items can also be meetings, reports or other kinds; only MailItem instances are
        ' kept.
        For Each value As Object In ofilteredItems
          Dim m As Outlook.MailItem = TryCast(value, Outlook.MailItem)
          If Not IsNothing(m) Then
            mailItems.Add(m)
          End If
        Next

        ' Die MEP mit den aktuellen Mails beschicken
        Dim lintMailCounter As Integer = 0

        Dim viewModelItems = New ObjectModel.ObservableCollection(Of ViewModels.MailItemViewModel)()

        ' With a filter text, a mail matches by subject when chkFilterBetreff is checked. If there
        ' is no subject match, it can still match by body when chkFilterMailtext is checked. Both
        ' tests ignore case.
        If Not txtFilter.Text.Trim = String.Empty Then

          For Each mi As Outlook.MailItem In mailItems
            ' Subject-Filter
            Dim volAddItem As Boolean = False
            ' A Nothing subject becomes an empty string, so the upper-casing cannot fail.
            Dim strValue As String = If(mi.Subject, String.Empty).ToUpper

            If chkFilterBetreff.IsChecked = True Or chkFilterBetreff.IsChecked Is Nothing Then
              If strValue.Contains(txtFilter.Text.Trim.ToUpper) Then
                If chkFilterBetreff.IsChecked IsNot Nothing Then
                  volAddItem = True
                End If
              End If
            End If

            If volAddItem = False Then
              If chkFilterMailtext.IsChecked = True Then
                strValue = If(mi.Body, String.Empty).ToUpper
                If strValue.Contains(txtFilter.Text.Trim.ToUpper) Then
                  volAddItem = True
                End If
              End If
            End If

            If volAddItem Then
              viewModelItems.Add(New ViewModels.MailItemViewModel(mi))
            End If
          Next
        Else
          mailItems.ForEach(Sub(mi) viewModelItems.Add(New ViewModels.MailItemViewModel(mi)))
        End If

        ' Spaltenüberschrift setzen
        radgrdcolMailsOutlook.Header = " " & oFolder.Name

        ' Spalten Sender und Empfänger initial einblenden
        ' bei Posteingangs-Outlookfolder Spalte Empfänger ausblenden
        ' bei Ausgangs-Outlookfolder Spalte Sender ausblenden

        Dim volShowSender As Boolean = True
        ' Folders are matched to the default Inbox, Outbox and Sent Items folders by display name
        ' only. The inbox hides the recipient column, and outbox and sent items hide the sender
        ' column.
        Dim volShowRecipient As Boolean = True

        Dim namespaceMAPI As Outlook.NameSpace = Common.VB.Classes.OutlookHelper.Application.GetNamespace("MAPI")

        If oFolder.Name = namespaceMAPI.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Name Then
          volShowRecipient = False
        ElseIf oFolder.Name = namespaceMAPI.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox).Name Then
          volShowSender = False
        ElseIf oFolder.Name = namespaceMAPI.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name Then
          volShowSender = False
        End If

        ' ToList makes a copy only so ForEach is available; the view model instances are shared,
        ' so the flags still reach the bound items.
        viewModelItems.ToList.ForEach(Sub(vm)
                                        vm.ShowSender = volShowSender
                                        vm.ShowRecipient = volShowRecipient
                                      End Sub)

        radgrdMailsOutlook.ItemsSource = viewModelItems
        lintMailCounter = viewModelItems.Count

        ' The count label reads "(keine Mails)" for 0, "(1 Mail)" for 1 and, for example, "(7
        ' Mails)" for 7. Only the empty case also raises a message box, worded by whether a filter
        ' was used.
        If lintMailCounter = 0 Then
          Dim lstrMsg As String = ""

          If Not txtFilter.Text.Trim = String.Empty Then
            lstrMsg = "Es wurden keine Mails mit dem Suchkriterium: " & txtFilter.Text.Trim & " gefunden."
          Else
            lstrMsg = "Es befinden sich derzeit keine Mails in dem ausgewählten Postfach."
          End If

          MessageBox.Show(lstrMsg, "Suche Mails...", MessageBoxButton.OK, MessageBoxImage.Information)
          txbAnzahlMails.Text = "(keine Mails)"
        ElseIf lintMailCounter = 1 Then
          txbAnzahlMails.Text = "(1 Mail)"
        Else
          txbAnzahlMails.Text = "(" & lintMailCounter.ToString & " Mails)"
        End If

        ' Immer die erste Mail vorauswählen
        ' und 'about:blank' öffnen
        Dim lstrPreviewFile As String = "about:blank"
        ' The newest mail is preselected and its preview loaded directly, so a preview shows right
        ' after loading.
        If lintMailCounter > 0 Then
          radgrdMailsOutlook.SelectedItem = radgrdMailsOutlook.Items(0)
          Dim filePath As String = MailPreview.GetMailPreviewFile(CType(radgrdMailsOutlook.Items(0), ViewModels.MailItemViewModel).Model)
          If Not String.IsNullOrEmpty(filePath) Then
            lstrPreviewFile = Common.VB.Classes.PathHelper.FilePathToURL(filePath)
          End If
        End If

        wbrOutlook.Navigate(lstrPreviewFile)

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Finally
        InfoPanel(String.Empty, False)
        Me.Cursor = Nothing
      End Try

    End Sub

    ''' <summary>
    ''' Uses the OrdnerName of the selected folder entry as the Outlook folder path. Without a
    ''' selection nothing happens.
    ''' </summary>
    Private Sub MailsAbrufenAusFolder()

      Try
        With radcboOrdner
          If IsNothing(.SelectedItem) = False Then
            Dim mailFolder As MailOrdner = .SelectedItem

            MailsAbrufen(mailFolder.OrdnerName)
          End If
        End With

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' Files the mails selected in radgrdMailsOutlook to the current archive member through the
    ''' shared MailAutoImport. The files it produces come back in
    ''' Evt_MailAutoImport_MailImportCompleted.
    ''' </summary>
    Private Sub MailsZuordnen()
      Try
        If radgrdMailsOutlook.SelectedItems.Count = 0 Then
          MessageBox.Show("Bitte markieren Sie die Mails die zugeordnet werden sollen.", "Mails zuordnen...", MessageBoxButton.OK, MessageBoxImage.Information)
          Exit Sub
        End If

        ' Mehr als 20 Mails kann händisch nicht zugeordnet werden
        If radgrdMailsOutlook.SelectedItems.Count > _MaxImportMails Then
          MessageBox.Show("Sie haben " & radgrdMailsOutlook.SelectedItems.Count.ToString & " Mails ausgewählt. " & vbNewLine &
                          "Je Vorgang können Sie max. " & _MaxImportMails.ToString & " Mails zuordnen.", "Mails zuordnen...", MessageBoxButton.OK, MessageBoxImage.Information)
          radgrdMailsOutlook.SelectedItems.Clear()

          Exit Sub
        End If

        Cursor = Input.Cursors.Wait

        ' markierte Outlook-Mails mit dem Vorgang verknüpfen
        Dim rgvMails As List(Of Outlook.MailItem) = (From vm In radgrdMailsOutlook.SelectedItems.OfType(Of ViewModels.MailItemViewModel)() Select vm.Model).ToList

        AppSettings.MailAutoImport.MailsZuordnen(rgvMails, AppSettings.KundeLieferantInteressent & AppSettings.KundeLieferantInteressentNr, If(_ArchivMember.Reparatur, "R", "P") & _ArchivMember.PrjRepNr)
        ' The selection is cleared after a successful hand-off, so a second drop cannot file the
        ' same mails again.
        radgrdMailsOutlook.SelectedItems.Clear()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Finally
        Cursor = Nothing
      End Try

    End Sub

    ''' <summary>
    ''' Opens the mailbox selection dialog for the current user. Only when it closes without Cancel
    ''' is the folder combo box reloaded from the database.
    ''' </summary>
    Private Sub PostfaecherAuswaehlen()

      Try
        ' geht nur wenn Outlook installiert
        If Common.VB.Classes.OutlookHelper.IsOutlookInstalled = False Then
          MessageBox.Show("Kein Outlook installiert.", "WinArchiv - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
          Exit Sub
        End If

        Dim mailOrdnerSvc As New CommonWinArchiv.Classes.MailOrdnerService(AppSettings.DataAccess, AppSettings.ComputerUser, AppSettings.MailUeberwachungBenutzerSpez)

        Dim mailOrdnerVM As New CommonWinArchiv.ViewModels.OutlookPostfächerViewModel(mailOrdnerSvc)
        ' Turns on the display column in the dialog, which controls the Anzeigen flag that
        ' FillMailFolderComboBox filters on.
        mailOrdnerVM.AnzeigenSpalteAnzeigen = True

        Dim wndOutlookFolders As New CommonWinArchiv.Views.OutlookPostfächer With {.DataContext = mailOrdnerVM}
        wndOutlookFolders.ShowDialog()

        If wndOutlookFolders.Cancel = False Then
          FillMailFolderComboBox()
        End If

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' The callback pumped by InfoPanel. Updating the overlay's layout makes the new info text take
    ''' effect before the caller continues.
    ''' </summary>
    Public Sub RefreshInfoText()
      With borWait
        .UpdateLayout()
      End With

    End Sub

    ''' <summary>
    ''' Entry point for both the filter button and the Enter key. It checks that Outlook is
    ''' installed and that the date range is valid before MailsAbrufen reads the pickers' values.
    ''' </summary>
    Private Sub StartMailsAbrufenAusFolder()
      Try

        If Common.VB.Classes.OutlookHelper.IsOutlookInstalled = False Then
          MessageBox.Show("Kein Outlook installiert.", "WinArchiv - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
          Exit Sub
        End If

        ' The fetch is stopped when either picker is empty or the range is reversed.
        If Not raddtpDatumVon.SelectedDate.HasValue OrElse Not raddtpDatumBis.SelectedDate.HasValue OrElse raddtpDatumBis.SelectedDate < raddtpDatumVon.SelectedDate Then
          MessageBox.Show("Bitte geben einen gültigen Zeitraum ein.", "Mails filtern...", MessageBoxButton.OK, MessageBoxImage.Information)
          raddtpDatumVon.Focus()

          Exit Sub
        End If

        MailsAbrufenAusFolder()

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

  End Class

End Namespace
