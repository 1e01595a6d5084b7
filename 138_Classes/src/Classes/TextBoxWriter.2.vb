Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading


Namespace Classes
''' <summary>
''' Sends Console output into a TextBox so that progress appears in the window.
''' </summary>
Public Class TextBoxWriter : Inherits TextWriter

    Private FTextBox As TextBox

    Public Sub New(ByVal pTextBox As TextBox)
        FTextBox = pTextBox
    End Sub

    ''' <summary>
    ''' Only reported to callers, since text reaches the TextBox as strings without conversion.
    ''' </summary>
    Public Overrides ReadOnly Property Encoding As Encoding
        Get
            Return System.Text.Encoding.Default
        End Get
    End Property

    ''' <summary>
    ''' Invoke blocks until the UI thread has run the delegate, so text keeps its order and callers
    ''' may be on any thread.
    ''' </summary>
    Public Overrides Sub Write(ByVal pValue As String)
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, DirectCast(Sub() FTextBox.AppendText(pValue), System.Action))
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, DirectCast(Sub() FTextBox.ScrollToEnd(), System.Action))
    End Sub

    Public Overrides Sub WriteLine(ByVal pValue As String)
        MyBase.WriteLine(pValue)
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, DirectCast(Sub() FTextBox.ScrollToEnd(), System.Action))
    End Sub

End Class
End Namespace
