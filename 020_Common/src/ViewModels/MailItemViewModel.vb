' Wraps an Outlook MailItem for display, reading recipient, sender, subject and date from the item
' on every access. ShowRecipient and ShowSender are view flags kept in this class, and they raise
' change notifications. The mail-backed properties raise none.
Imports Common.VB.Classes
Imports Microsoft.Office.Interop.Outlook

Namespace ViewModels
Public Class MailItemViewModel
    Inherits PropertyChangedBase

    Private _Model As MailItem
    Public ReadOnly Property Model As MailItem
        Get
            Return _Model
        End Get
    End Property

    Public ReadOnly Property Recipient As String
        Get
            Return Model.To
        End Get
    End Property

    Public ReadOnly Property Sender As String
        Get
            Return Model.SenderName
        End Get
    End Property

    Public ReadOnly Property SentOn As Date
        Get
            ' When Sent is False, ReceivedTime is returned instead of SentOn.
            If Not Model.Sent Then
                Return Model.ReceivedTime
            End If
            Return Model.SentOn
        End Get
    End Property

    Public Property ShowRecipient As Boolean
        Set
            ' The notification fires only on an actual change, so setting the same value twice
            ' raises just one event.
            If value <> ShowRecipient Then
                _ShowRecipient = value
                OnPropertyChanged(ShowReciPientPropertyName)
            End If
        End Set
        Get
            Return _ShowRecipient
        End Get
    End Property
    Private _ShowRecipient As Boolean
    Public Const ShowRecipientPropertyName As String = "ShowRecipient"

    Public Property ShowSender As Boolean
        Set
            If value <> ShowSender Then
                _ShowSender = value
                OnPropertyChanged(ShowSenderPropertyName)
            End If
        End Set
        Get
            Return _ShowSender
        End Get
    End Property
    Private _ShowSender As Boolean
    Public Const ShowSenderPropertyName As String = "ShowSender"

    Public ReadOnly Property Subject As String
        Get
            Return Model.Subject
        End Get
    End Property

    Public Sub New(pModel As MailItem)
        _Model = pModel
    End Sub

    ''' <summary>
    ''' Names for the mail-backed properties, available for raising or matching change
    ''' notifications.
    ''' </summary>
    Public Const RecipientPropertyName As String = "Recipient"
    Public Const SenderPropertyName As String = "Sender"
    Public Const SentOnPropertyName As String = "SentOn"
    Public Const SubjectPropertyName As String = "Subject"

End Class
End Namespace
