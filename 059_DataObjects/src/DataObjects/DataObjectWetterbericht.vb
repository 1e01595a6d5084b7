' Holds display data for one date. Wochentag is not stored but is recomputed from Datum by
' GetWochentag on every read, so it follows any later change to Datum.
Namespace DataObjects
    Public Class DataObjectWetterbericht
        Property Icon As System.Windows.Media.ImageSource
        Property TempMin As String
        Property TempMax As String
        ReadOnly Property Wochentag As String
            Get
                Return Common.VB.Classes.DateTimeFunctions.GetWochentag(Datum, True)
            End Get
        End Property
        Property Datum As Date
        Property Text As String
        Property Niederschlag As String

    End Class

End Namespace
