Namespace Classes
''' <summary>
''' Klasse Aktion enthält Konstanten für die Aktion vom Hinzufügen eines Dokuments
''' </summary>
Public Class Aktion
    ''' <summary>
    ''' A Const is copied into calling code at compile time, so changing this text means rebuilding
    ''' the code that uses it.
    ''' </summary>
    Public Const OCR As String = "OCR"
End Class
End Namespace
