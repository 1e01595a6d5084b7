' Decodes all barcodes in one image file with ZXing.Net, letting it also try rotated images and a
' slower, more thorough search.
Imports System.Drawing

Namespace Classes.BarcodeReader
    ''' <summary>
    ''' Reads every barcode of the image with ZXing.Net (all formats, searching harder).
    ''' </summary>
    Public Class ZXingBarcodeReader
        Implements IBarcodeReader

        Public Function ReadBarcodes(pstrImagePath As String) As List(Of String) Implements IBarcodeReader.ReadBarcodes
            Dim reader As New ZXing.BarcodeReader() With {.AutoRotate = True}
            reader.Options.TryHarder = True
            ' The Bitmap is disposed at the end, which releases the image file.
            Using bmp As New Bitmap(pstrImagePath)
                Dim results = reader.DecodeMultiple(bmp)
                ' DecodeMultiple returns Nothing when it finds no barcode, so callers get an empty
                ' list instead.
                If IsNothing(results) Then Return New List(Of String)
                Return results.Select(Function(r) r.Text).ToList()
            End Using
        End Function
    End Class
End Namespace
