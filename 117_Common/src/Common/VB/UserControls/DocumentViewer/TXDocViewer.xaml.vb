' Displays Word and RTF files in a TX Text Control behind the IDocViewer contract. LoadDoc waits
' until the control is loaded, picks a stream type from the file extension, and loads either the
' file or an RTF error page built by RTFErrMsg; then it applies the requested zoom. _ZoomMode
' records whether fit-to-width is active: FitToWidth sets it, while setting Zoom or a Ctrl-held
' ZoomFactor update clears it, and SizeChanged recomputes the zoom as long as it stays set. Page
' navigation finds the page at the vertical middle of the view and scrolls to the page before or
' after it. Exceptions in the event handlers and in most public methods are shown through
' Dialogs.CdMsgBox.ShowErr instead of being passed on.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Input
Imports Syncfusion.Windows.PdfViewer
Imports System.Windows

Namespace Common.VB.UserControls.DocumentViewer
Public Class TXDocViewer
    Implements IDocViewer

    Public Event DocumentLoaded(sender As Object, e As System.EventArgs) Implements UserControls.DocumentViewer.IDocViewer.DocumentLoaded
    Public Event Zoomed(sender As Object, e As System.EventArgs) Implements UserControls.DocumentViewer.IDocViewer.Zoomed

    Private _DocExtensions() As String = {".docx", ".doc", ".rtf"}
    ReadOnly Property DocExtensions() As String() Implements UserControls.DocumentViewer.IDocViewer.DocExtensions
        Get
            Return _DocExtensions
        End Get
    End Property

    ''' <summary>
    ''' Starts as the enum's default value; only FitWidth changes behavior, because it makes
    ''' SizeChanged refit the page.
    ''' </summary>
    Private _ZoomMode As EnumZoomMode

    Public Property Zoom() As Integer Implements UserControls.DocumentViewer.IDocViewer.Zoom
        Get
            Return (TXControl.ZoomFactor)
        End Get
        Set(ByVal value As Integer)
            ' An explicit zoom ends fit-width mode, so later resizes keep this factor.
            _ZoomMode = EnumZoomMode.Custom
            TXControl.ZoomFactor = value
        End Set
    End Property

    WriteOnly Property ZoomFactor As Integer
        Set(value As Integer)
            ' The assigned value itself is not used. The setter acts only when Ctrl is held: it
            ' treats the change as a user zoom, leaves fit-width mode and raises Zoomed.
            If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then
                _ZoomMode = EnumZoomMode.Custom
                RaiseEvent Zoomed(Me, New EventArgs())
            End If
        End Set
    End Property

    Private Sub Evt_TXControl_MouseMove(sender As Object, e As Input.MouseEventArgs) Handles TXControl.MouseMove
        Try
            Me.Focus()
            TXControl.Focus()
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_TXDocViewer_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
        Try
            ' The zoom is recomputed only in fit-width mode, so the page width keeps following the
            ' control's width as it resizes.
            If _ZoomMode = EnumZoomMode.FitWidth Then
                FitToWidth()
            End If
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DataContext = Me

    End Sub

    Function CanGoToNextPage() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanGoToNextPage
        Return True
    End Function

    Function CanGoToPrevPage() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanGoToPrevPage
        Return True
    End Function

    Function CanSearchText() As Boolean Implements UserControls.DocumentViewer.IDocViewer.CanSearchText
        ' Matches FindText, which does nothing for this viewer.
        Return False
    End Function

    Sub CloseDoc() Implements UserControls.DocumentViewer.IDocViewer.CloseDoc
        Try
            TXControl.ResetContents()

            ' The second collection reclaims objects that were finalized between the two calls.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Sub FindText(pstrSearchTerm As String) Implements UserControls.DocumentViewer.IDocViewer.FindText
    End Sub

    Sub FitToWidth() Implements UserControls.DocumentViewer.IDocViewer.FitToWidth
        Try
            Dim penuPageUnit As TXTextControl.MeasuringUnit

            ' The mode is set before the Sections check, so later resizes retry the fit even when
            ' there are no sections yet.
            _ZoomMode = EnumZoomMode.FitWidth

            If Not IsNothing(TXControl.Sections) Then
                penuPageUnit = TXControl.PageUnit
                ' Inches are needed so PageSize.Width can be multiplied by 96 device-independent
                ' pixels per inch; the previous unit is put back once the factor is set.
                TXControl.PageUnit = TXTextControl.MeasuringUnit.Inch

                Dim pobjSecFormat As TXTextControl.SectionFormat = TXControl.Sections.GetItem.Format

                Dim dblZoomFactor As Double
                ' E.g. ActualWidth 1017, scroll bar width 17, page width 8.5 inches: 100 * 1000 /
                ' (8.5 * 96) ≈ 122.5.
                dblZoomFactor = 100 * (TXControl.ActualWidth - SystemParameters.VerticalScrollBarWidth) / (pobjSecFormat.PageSize.Width * 96)
                TXControl.ZoomFactor = dblZoomFactor

                TXControl.PageUnit = penuPageUnit
            End If
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Private Function GetPageAtScrollPosition() As Integer
        Dim pintPageNo As Integer
        ' Takes the line at x 0 and half the control's height, so the current page is the one
        ' crossing the middle of the view; with ActualHeight 800 the point is (0, 400).
        pintPageNo = TXControl.Lines.GetItem(New System.Drawing.Point(0, TXControl.ActualHeight / 2)).Page
        Return pintPageNo
    End Function

    Sub GoToNextPage() Implements UserControls.DocumentViewer.IDocViewer.GoToNextPage
        Try
            ' On the last page the target exceeds Pages, and GoToPage ignores it.
            GoToPage(GetPageAtScrollPosition + 1)
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub GoToPage(pintPageNo As Integer)
        ' Valid page numbers run from 1 to Pages; zero, negative or too large numbers leave the
        ' view unchanged.
        If pintPageNo > 0 AndAlso pintPageNo <= TXControl.Pages Then
            Dim pobjPageColl As TXTextControl.PageCollection
            pobjPageColl = TXControl.GetPages()
            ' Moving the selection start into the target page puts the caret there; the scroll
            ' update then keeps the horizontal offset and changes only the vertical one, using the
            ' page bounds.
            TXControl.Selection.Start = pobjPageColl(pintPageNo).Start - 1
            TXControl.ScrollLocation = New Windows.Point(TXControl.ScrollLocation.X,
                                                         pobjPageColl.GetItem().Bounds.Top)
        End If
    End Sub

    Sub GoToPrevPage() Implements UserControls.DocumentViewer.IDocViewer.GoToPrevPage
        Try
            GoToPage(GetPageAtScrollPosition - 1)
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements UserControls.DocumentViewer.IDocViewer.LoadDoc
        Try
            ' Before the control is loaded, the call is put off: a Loaded handler repeats it with
            ' the same arguments and then removes itself, so it runs only once.
            If Not TXControl.IsLoaded Then
                Dim pfunc As New RoutedEventHandler(Sub(s, e)
                                                        LoadDoc(pstrDocFilePath, penuZoomMode, pintZoom)
                                                        RemoveHandler Me.TXControl.Loaded, pfunc
                                                    End Sub)
                AddHandler Me.TXControl.Loaded, pfunc
                Exit Sub
            End If

            Dim penuStrTyp As TXTextControl.StreamType
            penuStrTyp = TXTextControl.StreamType.All
            ' LCase makes the match case-insensitive, so "Report.DOCX" maps to WordprocessingML;
            ' StreamType.All remains the marker for an unsupported extension.
            Select Case LCase(IO.Path.GetExtension(pstrDocFilePath))
                Case ".doc"
                    penuStrTyp = TXTextControl.StreamType.MSWord                'MS Word 97 - 2003
                Case ".docx"
                    penuStrTyp = TXTextControl.StreamType.WordprocessingML      'Word XML (WordprocessingML)
                Case ".rtf"
                    penuStrTyp = TXTextControl.StreamType.RichTextFormat        'RTF
            End Select

            If penuStrTyp = TXTextControl.StreamType.All Then
                ShowErrMsg("Dieses Dokument kann nicht angezeigt werden.")
            Else
                Try
                    ' FileShare.ReadWrite lets the file open even while another process has it
                    ' open for writing; a failed load shows the error page in place of the
                    ' document.
                    Using fs As New IO.FileStream(pstrDocFilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                        TXControl.Load(fs, penuStrTyp)
                    End Using
                Catch ex As Exception
                    ShowErrMsg("Dieses Dokument kann nicht angezeigt werden.")
                End Try
            End If

            ' This also runs after an error page is shown, so the zoom request applies to whatever
            ' the control now holds.
            Select Case penuZoomMode
                Case EnumZoomMode.FitWidth
                    FitToWidth()
                Case Else
                    Zoom = pintZoom
            End Select
        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, , MessageBoxButton.OK)
        End Try
    End Sub

    Private Function RTFErrMsg(pstrErrMsg As String) As String
        Dim pstrRTFErrMsg As String
        pstrRTFErrMsg = ""

        ' The header sets ANSI code page 1252 and declares Calibri as the only font.
        pstrRTFErrMsg = pstrRTFErrMsg & "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1031{\fonttbl{\f0\fnil\fcharset0 Calibri;}}" & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "{\*\generator Riched20 6.2.9200}\viewkind4\uc1 " & vbCrLf
        ' \qc centers the text, the run of empty \par lines pushes the message down, and \b\fs24
        ' makes it bold at 12 points, since \fs counts half-points.
        pstrRTFErrMsg = pstrRTFErrMsg & "\pard\sa200\sl276\slmult1\qc\f0\fs22\lang7\par" & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "\par" & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "\b\fs24\par" & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "\par" & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "\par" & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "\par" & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "\par" & vbCrLf
        ' Backslashes are doubled so the message cannot be read as RTF control words, and each
        ' CRLF becomes \par so every line is its own paragraph; "a\b" & vbCrLf & "c" becomes
        ' "a\\b\par" & vbCrLf & "c".
        pstrRTFErrMsg = pstrRTFErrMsg & Replace(Replace(pstrErrMsg, "\", "\\"), vbCrLf, "\par" & vbCrLf)

        pstrRTFErrMsg = pstrRTFErrMsg & vbCrLf
        pstrRTFErrMsg = pstrRTFErrMsg & "\par" & vbCrLf
        ' Closes the group opened by {\rtf1, which ends the document.
        pstrRTFErrMsg = pstrRTFErrMsg & "}" & vbCrLf

        Return pstrRTFErrMsg
    End Function

    Private Sub ShowErrMsg(pstrErrMsg As String)
        ' Loading the RTF string replaces any current content with the centered message.
        TXControl.Load(RTFErrMsg(pstrErrMsg), TXTextControl.StringStreamType.RichTextFormat)
    End Sub

End Class
End Namespace
