' Sends TextWriter output into a WPF TextBox, appending each character on the box's dispatcher
' thread.
Imports System.IO
Imports System.Windows.Controls

Namespace Classes
Partial Public Class TextBoxWriter

    Inherits TextWriter

    Dim txtTextBox As TextBox

    Sub New(ByVal textBox As TextBox)

        txtTextBox = textBox

    End Sub

    Public Overrides Sub Write(ByVal value As Char)

        If Not txtTextBox.Dispatcher.CheckAccess() Then

            ' Invoke is synchronous, so a background writer waits until the UI thread has appended
            ' the character.
            txtTextBox.Dispatcher.Invoke(Sub() Write(value))

        Else

            txtTextBox.Text += value

        End If

    End Sub

    Public Overrides ReadOnly Property Encoding() As System.Text.Encoding
        Get

            Return System.Text.Encoding.Unicode

        End Get
    End Property

End Class
End Namespace
