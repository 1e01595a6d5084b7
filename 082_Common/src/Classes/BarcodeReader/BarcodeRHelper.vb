Namespace Classes.BarcodeReader
    ''' <summary>
    ''' Stand-in for the first barcode reader the program tries: the library it wraps is not in the repository and is
    ''' named nowhere, so it reads no barcode, and the next reader (ZXingBarcodeReader) does the work.
    ''' </summary>
    Public Class BarcodeRHelper
        Implements IBarcodeReader

        Public Function ReadBarcodes(pstrImagePath As String) As List(Of String) Implements IBarcodeReader.ReadBarcodes
            Return New List(Of String)
        End Function
    End Class
End Namespace
