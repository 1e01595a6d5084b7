' Holds one line item for display; its string properties start as empty strings rather than
' Nothing.
Namespace SuchMasken.Classes
Public Class Position

    Public Property Bezeichnung As String
    Public Property EHPreis As Double
    Public Property Festpreis As Double
    Public Property LeistNr As String
    Public Property LfdNr As Integer
    Public Property Menge As Double
    Public Property Mengeneinheit As String
    Public Property PosNr As String
    Public Property PrjRepNr As String

    Public Sub New()
        Bezeichnung = ""
        LeistNr = ""
        Mengeneinheit = ""
        PosNr = ""
        PrjRepNr = ""
    End Sub

    ''' <summary>
    ''' A nonzero Festpreis overrides EHPreis; for example, Festpreis 0 with EHPreis 12.5 gives
    ''' 12.5, and Festpreis 20 gives 20.
    ''' </summary>
    ReadOnly Property EHPreisKalkuliert As Double
        Get
            If Festpreis <> 0 Then
                Return Festpreis
            Else
                Return EHPreis
            End If
        End Get
    End Property

End Class
End Namespace
