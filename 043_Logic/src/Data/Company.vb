' Pairs Firmenname with RecordNr; ToString returns Firmenname, so bound lists display the name.
Namespace Data
Public Class Company
    Public Property Firmenname As String
    Public Property RecordNr As Integer

    Public Overrides Function ToString() As String
        Return Firmenname
    End Function

End Class
End Namespace
