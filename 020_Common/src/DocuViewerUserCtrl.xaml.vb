' Shows a document file whose path comes from the Document dependency property and offers to mail
' it as an attachment or to open it. The property's change callback copies each new value into the
' inner viewer, and both buttons read the path back from that viewer and stop with a notice when
' the file is missing. Mailing goes through one MAPI instance whose asynchronous completion event
' reports errors.
Imports System.Windows
Imports System.IO
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Public Class DocuViewerUserCtrl

    ''' <summary>
    ''' Defaults to an empty string; the callback runs only when the value changes.
    ''' </summary>
    Public Shared ReadOnly DocumentProperty As DependencyProperty = DependencyProperty.Register(NameOf(Document), GetType(String), GetType(DocuViewerUserCtrl),
                                                                  New FrameworkPropertyMetadata("", New PropertyChangedCallback(AddressOf Evt_DocumentPropertyChanged)))

    Public Property Document As String
        Get
            Return CStr(GetValue(DocumentProperty))
        End Get
        Set(ByVal value As String)
            SetValue(DocumentProperty, value)
        End Set
    End Property

    Private Shared Sub Evt_DocumentPropertyChanged(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

        Dim docUserCtrl As DocuViewerUserCtrl = TryCast(sender, DocuViewerUserCtrl)

        If Not IsNothing(docUserCtrl) Then

            docUserCtrl.docvwDocViewer.Document = docUserCtrl.Document

        End If

    End Sub

    ''' <summary>
    ''' WithEvents lets the completion handler below bind with Handles; the same instance is reused
    ''' for every mail.
    ''' </summary>
    Private WithEvents _MAPI As New MAPI

    Private Sub Evt_MAPI_SendMailCompleted(ByVal sender As Object, ByVal e As EventArgs) Handles _MAPI.SendMailCompleted

        ' MAPI Event Handlers
        Try

            Dim mapiError As Integer = CType(sender, MAPI).Error

            ' Codes 0 and 1 pass silently; any other code is shown with the text
            ' MAPI.GetErrorMessage gives for it.
            If mapiError <> 0 And Not mapiError = 1 Then

                MessageBox.Show("MAPI-Fehler aufgetreten: " & MAPI.GetErrorMessage(mapiError), "MAPI-Fehler", MessageBoxButton.OK, MessageBoxImage.Exclamation)

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Evt_radbtnAttachToMail_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAttachToMail.Click

        Try

            Dim fullName As String = docvwDocViewer.Document

            ' File.Exists is False for an empty or null path, so the default value also ends up
            ' here.
            If Not File.Exists(fullName) Then
                MessageBox.Show("Dokument liegt nicht vor.", "als E-Mail senden...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If

            Dim mailSubject As String = "E-Mail - " & Path.GetFileName(fullName)

            ' Clearing first keeps attachments from an earlier send out of this mail.
            _MAPI.Clear()

            _MAPI.AddAttachment(fullName)

            ' Returns at once; the outcome arrives later through SendMailCompleted.
            _MAPI.SendMailPopupAsync(mailSubject, "")

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Evt_radbtnOpenDocument_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOpenDocument.Click

        Try

            Dim fullName As String = docvwDocViewer.Document

            If Not File.Exists(fullName) Then
                MessageBox.Show("Dokument liegt nicht vor.", "Dokument öffnen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If

            ' The quotes keep a path with spaces together as one argument to explorer.
            Process.Start("explorer", Chr(34) & fullName & Chr(34))

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
