Namespace Classes.BarcodeReader
    ''' <summary>
    ''' Reads the barcodes of one image file (a scanned page).
    ''' </summary>
    Public Interface IBarcodeReader
        Function ReadBarcodes(pstrImagePath As String) As List(Of String)
    End Interface
End Namespace
