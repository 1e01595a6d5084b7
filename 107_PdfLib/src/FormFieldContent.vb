Imports iTextSharp.text.pdf

''' <summary>
''' Name, value and list options of one form field, as read from a PDF or set for filling one.
''' </summary>
Public Class FormFieldContent

    Public Property Name As String
    Public Property Value As String
    Public Property ListOptions As New List(Of ListOption)

    Public Sub InitByPdfReader(ByVal pdfR As PdfReader, ByVal pstrName As String)
        Name = pstrName
        Value = pdfR.AcroFields.GetField(pstrName)
        Dim arrExport = pdfR.AcroFields.GetListOptionExport(pstrName)
        Dim arrDisplay = pdfR.AcroFields.GetListOptionDisplay(pstrName)
        If Not IsNothing(arrExport) Then
            For i = 0 To arrExport.Length - 1
                ListOptions.Add(New ListOption With {.ExportOption = arrExport(i), .DisplayOption = If(IsNothing(arrDisplay), arrExport(i), arrDisplay(i))})
            Next
        End If
    End Sub

End Class
