Imports iTextSharp.text.pdf

''' <summary>
''' A page of a form template (numbered from 1) with the form fields placed on it.
''' </summary>
Public Class PageDef

    Public Property PageNumber As Integer
    Public Property BitmapImage As System.Drawing.Bitmap
    Public Property FormFieldDefs As New List(Of FormFieldDef)

    Public Sub InitByPdfReader(ByVal pdfR As PdfReader, ByVal pintPageNumber As Integer)
        PageNumber = pintPageNumber
    End Sub

End Class
