' Logger for the Ade API client that writes each message into a WPF RichTextBox, white for debug
' and info messages and red for errors. Every message goes through AppendText, which masks the
' software id and colours only the newly inserted text. Until SetOutputTextbox supplies a box,
' messages are dropped without error. Writes touch the control directly, so calls must run on its
' UI thread.
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports Brineria.Ade.Api

Namespace Utils
Public Class AdeApiLogger
    Inherits AdeApiLoggerBase
    Private mTextbox As RichTextBox
    Private ReadOnly mSoftwareId As String
    Sub New(softwareId As String)
        MyBase.New()
        mSoftwareId = softwareId
    End Sub
    Private Sub AppendText(textBox As RichTextBox, text As String, brush As SolidColorBrush, Optional appendLineBreak As Boolean = True)
        'Remove the softwareId from the log
        Dim textToLog As String = If(text, String.Empty).Replace(mSoftwareId, "<softwareId>")

        If Not textBox Is Nothing Then
            ' An empty range at the document end acts as an insertion point. Setting its Text
            ' inserts the message and the range then spans only that text, so the colour does not
            ' spill onto earlier lines.
            Dim range = New TextRange(textBox.Document.ContentEnd, textBox.Document.ContentEnd)
            range.Text = textToLog
            range.ApplyPropertyValue(TextElement.ForegroundProperty, brush)

            If appendLineBreak Then
                textBox.AppendText(Environment.NewLine)
            End If

            textBox.ScrollToEnd()
        End If
    End Sub
    Public Overrides Sub Debug(message As Object)
        AppendText(mTextbox,
                   If(message Is Nothing, String.Empty, message.ToString()),
                   Brushes.White)
    End Sub
    ''' <summary>
    ''' String.Format throws FormatException when the format refers to more arguments than are
    ''' supplied.
    ''' </summary>
    Public Overrides Sub DebugFormat(format As String, ParamArray args() As Object)
        AppendText(mTextbox,
                   String.Format(format, args),
                   Brushes.White)
    End Sub
    Public Overrides Sub ErrorFormat(format As String, ParamArray args() As Object)
        AppendText(mTextbox,
                   String.Format(format, args),
                   Brushes.Red)
    End Sub
    Public Overrides Sub Info(message As Object)
        AppendText(mTextbox,
                   If(message Is Nothing, String.Empty, message.ToString()),
                   Brushes.White)
    End Sub
    Public Overrides Sub InfoFormat(format As String, ParamArray args() As Object)
        AppendText(mTextbox,
                   String.Format(format, args),
                   Brushes.White)
    End Sub
    Public Sub SetOutputTextbox(textbox As RichTextBox)
        mTextbox = textbox
    End Sub
    Public Overrides Sub [Error](message As Object)
        AppendText(mTextbox,
                   If(message Is Nothing, String.Empty, message.ToString()),
                   Brushes.Red)
    End Sub
End Class
End Namespace
