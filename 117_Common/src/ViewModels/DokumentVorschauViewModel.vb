' Holds the state that a document preview view binds to: the document string, a search term, a
' rendering value, viewer switches, and flags for next/previous navigation. View actions arrive
' through four DelegateCommands. The navigation commands become the NextDocument and PrevDocument
' events for a subscriber to handle, and the unload command clears Dokument. Every setter except
' Suchbegriff returns early on an unchanged value and otherwise raises PropertyChanged with its
' name constant. The private DocumentUpdated event carries the viewer's binding-target updates
' back to the Dokument setter while that setter is notifying.
Option Strict On

Imports System.Threading
Imports Telerik.Windows.Controls
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging

Namespace ViewModels
Public Class DokumentVorschauViewModel
    Inherits Common.VB.Classes.PropertyChangedBase

#Region "Ereignisdeklarationen"
    ''' <summary>
    ''' Raised only from the next-document command. The view model does not change Dokument in
    ''' response, so the subscriber must supply the new document.
    ''' </summary>
    Public Event NextDocument()
    Public Event PrevDocument()
    ''' <summary>
    ''' Private, so only the Dokument setter subscribes to it. It fires when the viewer reports that
    ''' its Document binding target was updated.
    ''' </summary>
    Private Event DocumentUpdated()
#End Region

#Region "Konstanten"
    ''' <summary>
    ''' Each constant equals its property's name and is what that setter passes to
    ''' OnPropertyChanged, so renaming a property means changing its constant as well.
    ''' </summary>
    Public Const CanGoToNextDocPropertyName As String = "CanGoToNextDoc"
    Public Const CanGoToPrevDocPropertyName As String = "CanGoToPrevDoc"
    Public Const DokumentPropertyName As String = "Dokument"
    Public Const IsTextSearchEnabledPropertyName As String = "IsTextSearchEnabled"
    Public Const IsXRechDocViewerEnabledPropertyName As String = "IsXRechDocViewerEnabled"
    Public Const PdfRenderingPropertyName As String = "PdfRendering"
    Public Const SuchbegriffPropertyName As String = "Suchbegriff"
#End Region

#Region "Membervariablen"
    Private _CanGoToNextDoc As Boolean
    Private _CanGoToPrevDoc As Boolean
    Private _DocumentViewerNextDocumentCommand As New DelegateCommand(AddressOf Cmd_DocumentViewerNextDocumentCommand)
    Private _DocumentViewerPrevDocumentCommand As New DelegateCommand(AddressOf Cmd_DocumentViewerPrevDocumentCommand)
    Private _DocumentViewerTargetUpdatedCommand As New DelegateCommand(AddressOf Cmd_DocumentViewerTargetUpdatedCommand)
    ''' <summary>
    ''' Starts as an empty string, so the unload command's reset to String.Empty on a fresh instance
    ''' changes nothing and raises no notification.
    ''' </summary>
    Private _Dokument As String = ""
    Private _DokumentVorschauUnloadedCommand As New DelegateCommand(AddressOf Cmd_DokumentVorschauUnloadedCommand)
    Private _IsTextSearchEnabled As Boolean
    Private _IsXRechDocViewerEnabled As Boolean
    Private _PdfRendering As Integer
    Private _Suchbegriff As String
#End Region

#Region "Properties"
    Public Property CanGoToNextDoc As Boolean
        Get
            Return _CanGoToNextDoc
        End Get
        Set(value As Boolean)

            If value = _CanGoToNextDoc Then Exit Property

            _CanGoToNextDoc = value
            OnPropertyChanged(CanGoToNextDocPropertyName)
        End Set
    End Property

    Public Property CanGoToPrevDoc As Boolean
        Get
            Return _CanGoToPrevDoc
        End Get
        Set(value As Boolean)

            If value = _CanGoToPrevDoc Then Exit Property

            _CanGoToPrevDoc = value
            OnPropertyChanged(CanGoToPrevDocPropertyName)
        End Set
    End Property

    Public ReadOnly Property DocumentViewerNextDocumentCommand As DelegateCommand
        Get
            Return _DocumentViewerNextDocumentCommand
        End Get
    End Property

    Public ReadOnly Property DocumentViewerPrevDocumentCommand As DelegateCommand
        Get
            Return _DocumentViewerPrevDocumentCommand
        End Get
    End Property

    Public ReadOnly Property DocumentViewerTargetUpdatedCommand As DelegateCommand
        Get
            Return _DocumentViewerTargetUpdatedCommand
        End Get
    End Property

    Public Property Dokument As String
        Get
            Return _Dokument
        End Get
        Set(value As String)
            ' String.Equals compares ordinally and treats Nothing and "" as different, so
            ' switching between those two values still raises a change notification.
            If String.Equals(value, _Dokument) Then Exit Property
            ' The reset event is signalled if DocumentUpdated fires during OnPropertyChanged
            ' below, which happens when the bound viewer synchronously reports its Document target
            ' updated through DocumentViewerTargetUpdatedCommand.
            Dim loResetEvent As New AutoResetEvent(False)
            Dim loHandler As DocumentUpdatedEventHandler = Sub() loResetEvent.Set()
            AddHandler DocumentUpdated, loHandler

            _Dokument = value
            OnPropertyChanged(DokumentPropertyName)
            ' The handler is detached as soon as notification returns, so a later TargetUpdated
            ' from the viewer reaches no handler from this call.
            RemoveHandler DocumentUpdated, loHandler
            loResetEvent.Dispose()

        End Set
    End Property

    Public ReadOnly Property DokumentVorschauUnloadedCommand As DelegateCommand
        Get
            Return _DokumentVorschauUnloadedCommand
        End Get
    End Property

    Public Property IsTextSearchEnabled As Boolean
        Get
            Return _IsTextSearchEnabled
        End Get
        Set(value As Boolean)
            If value = _IsTextSearchEnabled Then Exit Property

            _IsTextSearchEnabled = value
            OnPropertyChanged(IsTextSearchEnabledPropertyName)
        End Set
    End Property

    Public Property IsXRechDocViewerEnabled As Boolean
        Get
            Return _IsXRechDocViewerEnabled
        End Get
        Set(value As Boolean)
            If value = _IsXRechDocViewerEnabled Then Exit Property

            _IsXRechDocViewerEnabled = value
            OnPropertyChanged(IsXRechDocViewerEnabledPropertyName)
        End Set
    End Property

    Public Property PdfRendering As Integer
        Get
            Return _PdfRendering
        End Get
        Set(value As Integer)
            If value = _PdfRendering Then Exit Property

            _PdfRendering = value
            OnPropertyChanged(PdfRenderingPropertyName)
        End Set
    End Property

    Public Property Suchbegriff As String
        Get
            Return _Suchbegriff
        End Get
        Set(value As String)
            ' There is no equality check here, so assigning the same term again still raises
            ' PropertyChanged and bound targets are refreshed.
            _Suchbegriff = value
            OnPropertyChanged(SuchbegriffPropertyName)
        End Set
    End Property
#End Region

#Region "Commands"
    Private Sub Cmd_DocumentViewerNextDocumentCommand(pObj As Object)
        ' Subscribers run synchronously inside RaiseEvent, so their exceptions are caught and
        ' logged here instead of reaching the command caller.
        Try
            RaiseEvent NextDocument()
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Cmd_DocumentViewerPrevDocumentCommand(pObj As Object)
        ' Same handling as the next-document command: subscriber exceptions are logged, not
        ' rethrown.
        Try
            RaiseEvent PrevDocument()
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Cmd_DocumentViewerTargetUpdatedCommand(pObj As Object)
        Try
            ' pObj must be the DataTransferEventArgs of a TargetUpdated binding event. Any other
            ' argument, or Nothing, throws, and the exception is logged below. Only updates to the
            ' Document property signal the Dokument setter.
            Dim lsPropertyName As String = CType(pObj, System.Windows.Data.DataTransferEventArgs).Property.Name
            If lsPropertyName = "Document" Then
                RaiseEvent DocumentUpdated()
            End If
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Cmd_DokumentVorschauUnloadedCommand(pObj As Object)
        Try
            ' Goes through the setter, so the view sees a PropertyChanged for Dokument. If the
            ' value is already empty, nothing happens.
            Dokument = String.Empty
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub
#End Region

End Class
End Namespace
