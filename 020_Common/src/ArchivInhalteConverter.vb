' Formats values for display through two shared converter instances, each wrapping its own lambda.
' The constructor is private, so only these two instances exist, and Convert simply forwards the
' value to the lambda. ConvertBack throws, so the converters work only in one-way bindings.
Imports System.Globalization
Imports System.Windows.Data

Namespace WinArchivVB
    ''' <summary>
    ''' Display converters of the archive-content header (Main.xaml, template Header_ArchivInhalt): file size and
    ''' last-modified date in short form.
    ''' </summary>
    Public NotInheritable Class ArchivInhalteConverter
        Implements IValueConverter

        Private ReadOnly _Convert As Func(Of Object, Object)

        Private Sub New(pConvert As Func(Of Object, Object))
            _Convert = pConvert
        End Sub

        ''' <summary>Bytes as "12 KB", "3,4 MB" …</summary>
        Public Shared ReadOnly FileSizeDisplayConverter As New ArchivInhalteConverter(
            Function(v)
                ' IsNumeric also accepts numeric strings, so "2048" is formatted like the number
                ' 2048; Nothing or text gives "".
                If v Is Nothing OrElse Not IsNumeric(v) Then Return ""
                Dim dblSize As Double = CDbl(v)
                Dim strEinheiten() As String = {"Byte", "KB", "MB", "GB", "TB"}
                Dim i As Integer = 0
                ' Divides by 1024 until the size is below 1024 or TB is reached: 3 565 158 gives
                ' 3481.6 KB, then "3,4 MB" in a German culture. Anything of 1024 TB or more stays
                ' in TB.
                While dblSize >= 1024 AndAlso i < strEinheiten.Length - 1
                    dblSize /= 1024
                    i += 1
                End While
                ' Plain bytes use N0 with group separators, for example "900 Byte", while larger
                ' units show one optional decimal.
                Return If(i = 0, dblSize.ToString("N0"), dblSize.ToString("0.#")) & " " & strEinheiten(i)
            End Function)

        ''' <summary>A date as "dd.MM.yyyy HH:mm", or "" without one.</summary>
        Public Shared ReadOnly DateDisplayConverter As New ArchivInhalteConverter(
            Function(v) If(TypeOf v Is Date, CDate(v).ToString("dd.MM.yyyy HH:mm"), ""))

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            Return _Convert(value)
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' Binding back to the source is not supported, so a two-way binding fails here.
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace
