' Displays .doc, .docx and .rtf files in a TX Text Control hosted in a WPF user control, with its
' own page navigation and zoom. mZoomMode records whether width fitting is active. FitToWidth sets
' it, and SizeChanged re-runs the fit while it holds; setting Zoom or a Ctrl-modified ZoomFactor
' switches it to Custom. LoadDoc waits until the control has loaded, picks a stream type from the
' extension, reads the file through a shared-read stream and then applies the requested zoom.
' Unsupported or unreadable files are replaced by an RTF message shown in the control, and other
' exceptions go to ShowErr.
Imports System.IO
Imports System.Windows.Interop
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports TXTextControl
Imports TXTextControl.WPF
Imports Common.VB.Dialogs
Imports Common.VB.Dialogs.CdMsgBox

Namespace Common.VB.UserControls.DocumentViewer
    Partial Public Class TXDocViewer
        Inherits UserControl
        Implements IDocViewer
        Public Sub New()
            InitializeComponent()
            ' Bindings in this control's markup resolve against its own properties.
            Me.DataContext = Me
        End Sub

        ''' <summary>
        ''' Of the zoom modes, only FitWidth changes behaviour here: it makes resizes re-fit the
        ''' page width.
        ''' </summary>
        Private mZoomMode As EnumZoomMode
        Public Property Zoom() As Integer Implements IDocViewer.Zoom
            Get
                Return Me.TXControl.ZoomFactor
            End Get
            Set(value As Integer)
                ' An explicit zoom leaves fit-to-width mode, so later resizes no longer overwrite
                ' the chosen factor.
                mZoomMode = EnumZoomMode.Custom
                Me.TXControl.ZoomFactor = value
            End Set
        End Property
        ''' <summary>
        ''' The assigned value is ignored. Only a change made while Ctrl is held counts as a user
        ''' zoom: it drops fit-to-width and raises Zoomed.
        ''' </summary>
        Public WriteOnly Property ZoomFactor() As Integer
            Set(value As Integer)
                If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Then
                    mZoomMode = EnumZoomMode.Custom
                    RaiseEvent Zoomed(Me, New EventArgs)
                End If
            End Set
        End Property


        Private Sub Evt_TXControl_MouseMove(sender As Object, e As MouseEventArgs) Handles TXControl.MouseMove
            Try
                ' Focusing the user control and then the TX control on mouse move lets the text
                ' control receive keyboard and wheel input without a click.
                Me.Focus()
                TXControl.Focus()
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub


        Private Sub Evt_TXDocViewer_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged
            Try
                ' Keeps the page fitted to the new width, but only while fit-to-width is the
                ' active mode.
                If mZoomMode = EnumZoomMode.FitWidth Then FitToWidth()
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' This returns True at any position, because GoToPage ignores out-of-range page numbers
        ''' and navigation at either end simply does nothing.
        ''' </summary>
        Public Function CanGoToNextPage() As Boolean Implements IDocViewer.CanGoToNextPage
            Return True
        End Function

        Public Function CanGoToPrevPage() As Boolean Implements IDocViewer.CanGoToPrevPage
            Return True
        End Function

        Public Function CanSearchText() As Boolean Implements IDocViewer.CanSearchText
            Return False
        End Function

        Public Sub CloseDoc() Implements IDocViewer.CloseDoc
            Try
                Me.TXControl.ResetContents()
                ' The second collection reclaims objects whose finalizers ran during
                ' WaitForPendingFinalizers.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Public Sub FindText(pstrSearchTerm As String) Implements IDocViewer.FindText

        End Sub

        Public Sub FitToWidth() Implements IDocViewer.FitToWidth
            Try
                mZoomMode = EnumZoomMode.FitWidth
                'could be nothing if called to early
                If IsNothing(Me.TXControl.Sections) Then Exit Sub
                ' The page unit is switched only while PageSize is read, then restored so other
                ' code sees the original unit.
                Dim penuCurrentUnit As TXTextControl.MeasuringUnit = Me.TXControl.PageUnit
                Me.TXControl.PageUnit = CType(2, TXTextControl.MeasuringUnit)
                Dim cfgDocSection As SectionFormat = Me.TXControl.Sections.GetItem().Format
                ' The control width minus a vertical scrollbar is divided by the page width plus
                ' 100, giving a percentage. For example, width 1000, scrollbar 17 and page width
                ' 800 give 100*983/900 = 109.2, so the zoom is 109.
                Me.TXControl.ZoomFactor =
                    CInt(100 * (Me.TXControl.ActualWidth - SystemParameters.VerticalScrollBarWidth) / (cfgDocSection.PageSize.Width + 100))
                Me.TXControl.PageUnit = penuCurrentUnit
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Private Function GetPageAtScrollPosition() As Integer
            ' The current page is taken as the page of the line at the vertical middle of the
            ' visible area, at x = 0.
            Return Me.TXControl.Lines.GetItem(New System.Drawing.Point(0, CInt(Me.TXControl.ActualHeight / 2))).Page
        End Function

        Public Sub GoToNextPage() Implements IDocViewer.GoToNextPage
            Try
                GoToPage(GetPageAtScrollPosition() + 1)
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Private Sub GoToPage(pintPageNo As Integer)
            ' Only page numbers from 1 to Pages are acted on; anything else, such as 0 from
            ' GoToPrevPage on the first page, leaves the view unchanged.
            If pintPageNo > 0 AndAlso pintPageNo <= Me.TXControl.Pages Then
                Dim pdocPages As PageCollection = Me.TXControl.GetPages()
                Me.TXControl.Selection.Start = pdocPages(pintPageNo).Start - 1
                ' The vertical scroll position is set after the selection has moved, and the
                ' horizontal scroll offset is kept.
                Me.TXControl.ScrollLocation = New Point(Me.TXControl.ScrollLocation.X,
                pdocPages.GetItem().Bounds.Top)
            End If
        End Sub

        Public Sub GoToPrevPage() Implements IDocViewer.GoToPrevPage
            Try
                GoToPage(GetPageAtScrollPosition() - 1)
            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Public Sub LoadDoc(pstrDocFilePath As String, penuZoomMode As EnumZoomMode, pintZoom As Integer) Implements IDocViewer.LoadDoc
            Try
                'init Docviewer after it has been rendered
                If Not Me.TXControl.IsLoaded Then
                    ' The handler repeats LoadDoc with the same arguments once the control has
                    ' loaded, then removes itself so it runs only once.
                    Dim hndLoaded As RoutedEventHandler = Sub(s, e)
                                                              LoadDoc(pstrDocFilePath, penuZoomMode, pintZoom)
                                                              RemoveHandler Me.TXControl.Loaded, hndLoaded
                                                          End Sub
                    AddHandler Me.TXControl.Loaded, hndLoaded
                    Exit Sub
                End If
                'check extension
                Dim penuStreamType As StreamType = StreamType.All
                ' LCase makes the match case-insensitive, so "Report.DOCX" maps to
                ' WordprocessingML. StreamType.All is left in place to mark an unrecognised
                ' extension.
                Select Case LCase(Path.GetExtension(pstrDocFilePath))
                    Case ".doc"
                        penuStreamType = StreamType.MSWord
                    Case ".docx"
                        penuStreamType = StreamType.WordprocessingML
                    Case ".rtf"
                        penuStreamType = StreamType.RichTextFormat
                End Select
                If penuStreamType = StreamType.All Then
                    ShowErrMsg("Dieses Dokument kann nicht angezeigt werden.")
                Else

                    'open file (with system-handle, TX control is not able to open files that are already open)
                    Dim pstmFS As FileStream = Nothing
                    Try
                        ' FileShare.ReadWrite allows opening a file that another process still has
                        ' open for writing. The Finally block disposes the stream after Load,
                        ' whether or not loading succeeded.
                        pstmFS = New FileStream(pstrDocFilePath, FileMode.Open,
                        FileAccess.Read, FileShare.ReadWrite)
                        Me.TXControl.Load(pstmFS, penuStreamType)
                    Catch ex As Exception
                        ' Any open or load failure shows the same message in place of the
                        ' document.
                        ShowErrMsg("Dieses Dokument kann nicht angezeigt werden.")
                    Finally
                        If pstmFS IsNot Nothing Then pstmFS.Dispose()
                    End Try

                End If
                ' The zoom is still applied after an error message has been loaded.
                Select Case penuZoomMode
                    Case EnumZoomMode.FitWidth
                        FitToWidth()
                    Case Else
                        Me.Zoom = pintZoom
                End Select


            Catch ex As Exception
                ShowErr(ex)
            End Try
        End Sub

        Public ReadOnly Property DocExtensions() As String() = {".docx", ".doc", ".rtf"} Implements IDocViewer.DocExtensions

        Public Event DocumentLoaded(sender As Object, e As EventArgs) Implements IDocViewer.DocumentLoaded

        Public Event Zoomed(sender As Object, e As EventArgs) Implements IDocViewer.Zoomed

        ''' <summary>
        ''' Builds a small RTF document with the message centred below several empty paragraphs.
        ''' Backslashes are doubled so they are not read as control words, and each CRLF becomes a
        ''' \par paragraph break. For example, "a\b" becomes "a\\b".
        ''' </summary>
        Private Function RTFErrMsg(pstrErrMsg As String) As String
            Return _
                "" &
                "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1031{\fonttbl{\f0\fnil\fcharset0 Calibri;}}" & vbCrLf &
                "{\*\generator Riched20 6.2.9200}\viewkind4\uc1 " & vbCrLf &
                "\pard\sa200\sl276\slmult1\qc\f0\fs22\lang7\par" & vbCrLf &
                "\par" & vbCrLf &
                "\b\fs24\par" & vbCrLf &
                "\par" & vbCrLf &
                "\par" & vbCrLf &
                "\par" & vbCrLf &
                "\par" & vbCrLf &
                Replace(Replace(pstrErrMsg, "\", "\\"), vbCrLf, "\par" & vbCrLf) & vbCrLf &
                "\par" & vbCrLf &
                "}" & vbCrLf
        End Function

        Private Sub ShowErrMsg(pstrErrMsg As String)
            ' Loading the message as an RTF string replaces whatever the control currently shows.
            Me.TXControl.Load(RTFErrMsg(pstrErrMsg), StringStreamType.RichTextFormat)
        End Sub

    End Class
End Namespace
