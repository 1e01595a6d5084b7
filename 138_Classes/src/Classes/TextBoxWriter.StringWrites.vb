' Sends text written to this TextWriter into a WPF TextBox, keeping the box scrolled to its end.
' Each call runs synchronously on the application's UI dispatcher, so it can be used from any
' thread.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading


Namespace Classes
Partial Public Class TextBoxWriter : Inherits TextWriter

    Public Overrides Sub Write(ByVal pValue As String)
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, DirectCast(Sub() txtTextBox.AppendText(pValue), System.Action))
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, DirectCast(Sub() txtTextBox.ScrollToEnd(), System.Action))
    End Sub

    Public Overrides Sub WriteLine(ByVal pValue As String)
        ' The base implementation writes the text through this writer's Write overloads, then the
        ' box is scrolled to the end.
        MyBase.WriteLine(pValue)
        Application.Current.Dispatcher.Invoke(DispatcherPriority.Normal, DirectCast(Sub() txtTextBox.ScrollToEnd(), System.Action))
    End Sub

End Class
End Namespace
