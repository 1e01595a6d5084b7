' Shows a document file by choosing, from the host-filled DocViewers list, the first viewer whose
' DocExtensions contain the file's extension, and falls back to a shared dummy viewer when none
' matches. Setting the Document property drives the whole path: the previous viewer is closed, the
' new one is placed in DocViewerContainer, and the file is loaded with the zoom carried over.
' Page, zoom and scale-combo controls act on the current viewer, while the previous/next document
' items only raise events for the host to answer. Text search runs on Enter and after each load,
' and only when IsTextSearchEnabled is set and the viewer can search.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Telerik.Windows.Controls
Imports System.ComponentModel

Imports Common.VB.Dialogs

Namespace Common.VB.UserControls.DocumentViewer


''' <summary>
''' Interaction logic for DocumentViewer.xaml
''' </summary>
Partial Public Class DocumentViewer

#Region " Declarations "

    ''' <summary>
    ''' Change callbacks run only when the value actually changes, so the default False does not by
    ''' itself collapse the next-document menu item.
    ''' </summary>
    Public Shared ReadOnly CanGoToNextDocProperty As DependencyProperty = DependencyProperty.Register("CanGoToNextDoc", GetType(Boolean), GetType(DocumentViewer), New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf Evt_CanGoToNextDocPropertyChanged)))
    Public Shared ReadOnly CanGoToPrevDocProperty As DependencyProperty = DependencyProperty.Register("CanGoToPrevDoc", GetType(Boolean), GetType(DocumentViewer), New FrameworkPropertyMetadata(False, New PropertyChangedCallback(AddressOf Evt_CanGoToPrevDocPropertyChanged)))
    ''' <summary>
    ''' Assigning the same path again raises no change, so it does not reload the document.
    ''' </summary>
    Public Shared ReadOnly DocumentProperty As DependencyProperty = DependencyProperty.Register("Document", GetType(String), GetType(DocumentViewer), New FrameworkPropertyMetadata("", New PropertyChangedCallback(AddressOf Evt_DocumentPropertyChanged)))
    ''' <summary>
    ''' No callback is registered, so changing this flag does not refresh the search panel's
    ''' visibility until CurrentDocViewer is next assigned.
    ''' </summary>
    Public Shared ReadOnly IsTextSearchEnabledProperty As DependencyProperty = DependencyProperty.Register("IsTextSearchEnabled", GetType(Boolean), GetType(DocumentViewer), New FrameworkPropertyMetadata(False))
    ''' <summary>
    ''' Kept in step with txtSearchTerm in both directions; the loop stops because writing an equal
    ''' value raises no further change.
    ''' </summary>
    Public Shared ReadOnly SearchTermProperty As DependencyProperty = DependencyProperty.Register("SearchTerm", GetType(String), GetType(DocumentViewer), New FrameworkPropertyMetadata("", New PropertyChangedCallback(AddressOf Evt_SearchTermPropertyChanged)))

#End Region

#Region " Events "

    ''' <summary>
    ''' Raised only from the document menu items; the control never changes Document in response, so
    ''' the host must set it.
    ''' </summary>
    Public Event NextDocument As EventHandler
    Public Event PrevDocument As EventHandler

#End Region

#Region " Properties "

    ''' <summary>
    ''' Bool to determine whether the document display triggers a direct display of the very Next Document when there is a recent Document Collection that was displayed 
    ''' </summary>
    ''' <value>True/False</value>
    ''' <returns>True/False</returns>
    Public Property CanGoToNextDoc() As Boolean
        Get
            Return GetValue(CanGoToNextDocProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(CanGoToNextDocProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Bool to determine whether the document display triggers a direct display of the very Previous Document when there is a recent Document Collection that was displayed 
    ''' </summary>
    ''' <value>True/False</value>
    ''' <returns>True/False</returns>
    Public Property CanGoToPrevDoc() As Boolean
        Get
            Return GetValue(CanGoToPrevDocProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(CanGoToPrevDocProperty, value)
        End Set
    End Property

    Public Property CurrentDocViewer() As IDocViewer
        Get
            ' Content is returned as IDocViewer, so anything else put into the container would
            ' fail this conversion.
            Return DocViewerContainer.Content
        End Get
        Private Set(ByVal value As IDocViewer)
            ' Content set
            DocViewerContainer.Content = value

            ' Items enablen/disablen
            radmnuitmPagePrev.Visibility = If(value.CanGoToPrevPage(), Visibility.Visible, Visibility.Collapsed)
            ' Item visibility is computed once per assignment, from the capabilities the new
            ' viewer reports at that moment.
            radmnuitmPageNext.Visibility = If(value.CanGoToNextPage(), Visibility.Visible, Visibility.Collapsed)
            ' And does not short-circuit, so CanSearchText is called even when search is disabled.
            stpSearch.Visibility = If(Me.IsTextSearchEnabled And value.CanSearchText(), Visibility.Visible, Visibility.Collapsed)

            ' Removing before adding keeps a single handler when the same viewer is assigned
            ' again, such as the dummy or a viewer reused for consecutive files. Handlers stay
            ' attached to viewers that are swapped out, which is why the DocumentLoaded handler
            ' checks its sender.
            RemoveHandler value.Zoomed, AddressOf Evt_CurrentDocViewer_Zoomed
            AddHandler value.Zoomed, AddressOf Evt_CurrentDocViewer_Zoomed
            RemoveHandler value.DocumentLoaded, AddressOf Evt_CurrentDocViewer_DocumentLoaded
            AddHandler value.DocumentLoaded, AddressOf Evt_CurrentDocViewer_DocumentLoaded
        End Set
    End Property

    Public Property Document() As String
        Get
            Return GetValue(DocumentProperty)
        End Get
        Set(ByVal value As String)
            SetValue(DocumentProperty, value)
        End Set
    End Property

    Public ReadOnly Property DocViewers() As ObservableCollection(Of IDocViewer)
        Get
            Return _DocViewers
        End Get
    End Property

    ''' <summary>
    ''' Order matters: LoadDoc takes the first viewer that claims an extension.
    ''' </summary>
    Dim _DocViewers As New ObservableCollection(Of IDocViewer)

    ''' <summary>
    ''' Created on first use and then reused for every fallback.
    ''' </summary>
    Public ReadOnly Property DummyDocViewer() As IDocViewer
        Get
            If IsNothing(_DummyDocViewer) Then
                _DummyDocViewer = New DummyDocViewer
            End If
            Return _DummyDocViewer
        End Get
    End Property
    Dim _DummyDocViewer As IDocViewer

    Public Property IsTextSearchEnabled() As Boolean
        Get
            Return GetValue(IsTextSearchEnabledProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsTextSearchEnabledProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Reads the Tag of the selected preset; a Tag of 0 or less means fit to width, and no
    ''' selection (after a manual zoom) gives Nothing.
    ''' </summary>
    Private ReadOnly Property ScaleFactor() As Integer?
        Get
            Dim RadScaleItem As RadComboBoxItem = TryCast(Me.radcboScaleFactor.SelectedItem, RadComboBoxItem)
            If Not IsNothing(RadScaleItem) Then
                Return CType(RadScaleItem.Tag, Integer)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property SearchTerm() As String
        Get
            Return GetValue(SearchTermProperty)
        End Get
        Set(ByVal value As String)
            SetValue(SearchTermProperty, value)
        End Set
    End Property

#End Region


#Region " Eventhandling "

    Private Shared Sub Evt_CanGoToNextDocPropertyChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim DataValue As Boolean = e.NewValue
        CType(sender, DocumentViewer).radmnuitmDocNext.Visibility = If(DataValue, Visibility.Visible, Visibility.Collapsed)
    End Sub

    Private Shared Sub Evt_CanGoToPrevDocPropertyChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim DataValue As Boolean = e.NewValue
        CType(sender, DocumentViewer).radmnuitmDocPrev.Visibility = If(DataValue, Visibility.Visible, Visibility.Collapsed)
    End Sub

    Private Sub Evt_CurrentDocViewer_DocumentLoaded(sender As Object, e As EventArgs)
        Try
            ' Ignores loads reported by viewers that are no longer shown.
            If sender Is Me.CurrentDocViewer Then
                Me.FindText()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_CurrentDocViewer_Zoomed(sender As Object, e As EventArgs)
        Try
            ' Clearing the preset marks the zoom as custom; the resulting SelectionChanged sees
            ' Nothing and does not zoom again.
            Me.radcboScaleFactor.SelectedItem = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Shared Sub Evt_DocumentPropertyChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim DataValue As String = e.NewValue
        CType(sender, DocumentViewer).LoadDoc(DataValue)
    End Sub

    Private Sub Evt_radcboScaleFactor_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radcboScaleFactor.SelectionChanged
        Try
            If Not IsNothing(Me.CurrentDocViewer) Then
                Dim int_Scale As Integer? = Me.ScaleFactor
                If int_Scale.HasValue Then
                    ' For example, a Tag of 150 sets Zoom to 150, while a Tag of 0 calls
                    ' FitToWidth.
                    Select Case int_Scale > 0
                        Case True
                            Me.CurrentDocViewer.Zoom = int_Scale
                        Case Else
                            Me.CurrentDocViewer.FitToWidth()
                    End Select
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radmnuitmDocNext_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmDocNext.Click
        RaiseEvent NextDocument(Me, System.EventArgs.Empty)
    End Sub

    Private Sub Evt_radmnuitmDocPrev_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmDocPrev.Click
        RaiseEvent PrevDocument(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' One handler serves both page items and dispatches on which item was clicked.
    ''' </summary>
    Private Sub Evt_radmnuitmPage_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmPageNext.Click, radmnuitmPagePrev.Click
        Try
            Select Case True
                Case sender Is Me.radmnuitmPagePrev
                    Me.CurrentDocViewer.GoToPrevPage()
                Case sender Is Me.radmnuitmPageNext
                    Me.CurrentDocViewer.GoToNextPage()
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radmnuitmZoom_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmZoomIn.Click, radmnuitmZoomOut.Click
        Try
            Dim int_OldZoom As Integer = Me.CurrentDocViewer.Zoom
            Dim int_NewZoom As Integer = 0
            Select Case True
                Case sender Is Me.radmnuitmZoomIn
                    ' Each step is 10 percent of the current zoom, so in and out are not
                    ' symmetric: 100 goes in to 110, and 110 goes out to 99. The division is
                    ' floating, and CInt rounds halves to even, so 105 becomes 115.5 and then 116.
                    int_NewZoom = CInt(int_OldZoom + (int_OldZoom / 100) * 10)
                Case sender Is Me.radmnuitmZoomOut
                    int_NewZoom = CInt(int_OldZoom - (int_OldZoom / 100) * 10)
            End Select
            Me.CurrentDocViewer.Zoom = int_NewZoom
            ' The preset no longer matches the zoom, so it is cleared.
            Me.radcboScaleFactor.SelectedItem = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Shared Sub Evt_SearchTermPropertyChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim DataValue As String = e.NewValue
        ' Only the text box is updated; the search does not run until Enter is pressed or a
        ' document loads.
        CType(sender, DocumentViewer).txtSearchTerm.Text = DataValue
    End Sub

    Private Sub Evt_txtSearchTerm_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtSearchTerm.KeyDown
        If e.Key = System.Windows.Input.Key.Enter Then
            Me.FindText()
        End If
    End Sub

    Private Sub Evt_txtSearchTerm_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles txtSearchTerm.TextChanged
        ' Typing updates SearchTerm so that bindings on the property see the term.
        Me.SearchTerm = Me.txtSearchTerm.Text
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' InitializeComponent must run first because the CurrentDocViewer setter touches named menu
    ''' items and the container.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' The dummy is shown until the first Document assignment, so CurrentDocViewer is never
        ' Nothing after construction.
        Me.CurrentDocViewer = Me.DummyDocViewer

    End Sub

    Public Sub FindText()
        ' Reads the text box rather than SearchTerm; the two hold the same text through the sync
        ' above.
        If Me.IsTextSearchEnabled And Me.CurrentDocViewer.CanSearchText Then
            Me.CurrentDocViewer.FindText(Me.txtSearchTerm.Text)
        End If
    End Sub

    Private Sub LoadDoc(ByVal pstrDocFilePath As String)
        Try
            ' The zoom is read from the outgoing viewer before it is closed, so the new document
            ' opens at the same zoom even if a different viewer handles it.
            Dim int_CurrentZoom As Integer = Me.CurrentDocViewer.Zoom
            Me.CurrentDocViewer.CloseDoc()
            ' The extension includes its dot, so "report.PDF" gives ".PDF", which matches ".pdf"
            ' because the comparison ignores case.
            Dim str_NewDocExt As String = System.IO.Path.GetExtension(pstrDocFilePath)
            Dim dv_NewDocViewer As IDocViewer = Me.DocViewers.FirstOrDefault(Function(dv As IDocViewer) dv.DocExtensions.Contains(str_NewDocExt, StringComparer.OrdinalIgnoreCase))
            Me.CurrentDocViewer = If(IsNothing(dv_NewDocViewer), Me.DummyDocViewer, dv_NewDocViewer)
            ' With no preset selected, ScaleFactor is Nothing, so the comparison is Nothing and
            ' counts as False. The new document then opens in Custom mode with the carried-over
            ' zoom; only the page-width entry (0) selects FitWidth.
            Dim enu_Zoom As EnumZoomMode = If(Me.ScaleFactor <= 0, EnumZoomMode.FitWidth, EnumZoomMode.Custom)
            ' Loading after the assignment means the new viewer's DocumentLoaded passes the sender
            ' check and triggers FindText.
            Me.CurrentDocViewer.LoadDoc(pstrDocFilePath, enu_Zoom, int_CurrentZoom)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region


End Class

End Namespace
