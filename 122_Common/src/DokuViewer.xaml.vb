' Shows a document that ships as an application resource. On ContentRendered, LoadFromStream
' copies the resource named by DocumentSource into a fresh temp file and points the viewer at it.
' On Closing, the viewer is cleared and that temp file is deleted. DocumentSource must be set
' before the window renders.
#Region "Imports"

Imports System.ComponentModel
Imports System.IO
Imports System.Windows

Imports Common.VB.Dialogs
Imports Common.VB.Classes

#End Region 'Imports

Partial Public Class DokuViewer
    Inherits Window

#Region "Declarations"

    Private _DocumentFilePath As String

#End Region 'Declarations

#Region "Properties"

    ''' <summary>
    ''' Built lazily and then cached. Its form is temp path, then \DokuViewer\, then a new GUID plus
    ''' the extension of DocumentSource's last "/" segment, so "Docs/Help.pdf" gives
    ''' "&lt;guid&gt;.pdf".
    ''' </summary>
    Private ReadOnly Property DocumentFilePath() As String
        Get
            If String.IsNullOrEmpty(_DocumentFilePath) Then

                Dim lstrFile = DocumentSource.Substring(DocumentSource.LastIndexOf("/") + 1)
                _DocumentFilePath = PathHelper.GetTempPath & "\DokuViewer\" & Guid.NewGuid.ToString & System.IO.Path.GetExtension(lstrFile)

            End If

            Return _DocumentFilePath

        End Get
    End Property

    Public Property DocumentSource() As String

#End Region 'Properties

#Region "Constructor"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region 'Constructor

#Region "Eventhandler"

    Private Sub Evt_DokuViewer_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            'Abschalten von evt. aktivem DocumentViewer
            docvwDocViewer.Document = String.Empty

            ' The viewer is cleared first so the file is no longer its document when it is
            ' deleted.
            If File.Exists(DocumentFilePath) Then File.Delete(DocumentFilePath)

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub Evt_DokuViewer_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered

        Try

            ' Clearing the cache makes DocumentFilePath build a new GUID path for this render.
            _DocumentFilePath = String.Empty

            LoadFromStream()

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

#End Region 'Eventhandler

#Region "Methods"

    Private Sub LoadFromStream()

        Try
            Dim pstrPath As String = Path.GetDirectoryName(DocumentFilePath)

            If Not Directory.Exists(pstrPath) Then Directory.CreateDirectory(pstrPath)

            'Download der Bilddatei via Stream...
            StreamHelper.WriteStreamToFile(Application.GetResourceStream(New Uri(DocumentSource, UriKind.Relative)).Stream, DocumentFilePath)

            'DocumentViewer rendern
            docvwDocViewer.Document = DocumentFilePath

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

#End Region 'Methods

End Class
