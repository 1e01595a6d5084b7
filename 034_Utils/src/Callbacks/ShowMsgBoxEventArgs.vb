' Event data for a message-box request. Text, caption, button set and image are fixed at
' construction. Result is writable, so the handler that shows the box can hand the user's choice
' back to whoever raised the event.
Imports System.Windows

Namespace Callbacks
Public Class ShowMsgBoxEventArgs

    Private _Text As String
    Private _Caption As String
    Private _Button As MessageBoxButton
    Private _Image As MessageBoxImage
    Private _Result As MessageBoxResult

    Public ReadOnly Property Text As String
        Get
            Return _Text
        End Get
    End Property

    Public ReadOnly Property Caption As String
        Get
            Return _Caption
        End Get
    End Property

    Public ReadOnly Property Button As MessageBoxButton
        Get
            Return _Button
        End Get
    End Property

    Public ReadOnly Property Image As MessageBoxImage
        Get
            Return _Image
        End Get
    End Property

    ''' <summary>
    ''' Stays MessageBoxResult.None, the enum's default, until a handler sets it.
    ''' </summary>
    Public Property Result As MessageBoxResult
        Get
            Return _Result
        End Get
        Set
            _Result = Value
        End Set
    End Property

    Public Sub New(text As String,
                   caption As String,
                   button As MessageBoxButton,
                   image As MessageBoxImage)

        _Text = text
        _Caption = caption
        _Button = button
        _Image = image

    End Sub

End Class
End Namespace
