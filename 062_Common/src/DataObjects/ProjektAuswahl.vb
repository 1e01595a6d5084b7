' Plain data object holding one project's selection fields as auto-implemented properties with no
' logic, validation or change notification, so values stay exactly as callers set them.
Namespace DataObjects
Public Class ProjektAuswahl

#Region "Properties"
    Public Property Aktiviert As Boolean
    Public Property Arbeitsauftrag As Boolean
    Public Property BauleiterName As String
    Public Property BauleiterPersNr As String
    Public Property BauphaseFirst As Date
    Public Property BauphaseLast As Date
    ''' <summary>
    ''' InAktivGültigAb and PrjEndeFix are the only nullable dates here and may be Nothing;
    ''' BauphaseFirst and BauphaseLast fall back to Date.MinValue when never set.
    ''' </summary>
    Public Property InAktivGültigAb As Date?
    Public Property IstStunden As Double
    Public Property Kunde As String
    Public Property KundenNr As String
    Public Property LKZ As String
    Public Property PLZ As String
    Public Property PrjBezeichnung As String
    Public Property PrjEndeFix As Date?
    Public Property PrjNr As String
    Public Property ProjektArt As String
    Public Property ProjektStatus As String
    Public Property Reparatur As Boolean
    Public Property SelectAll As String
    Public Property SollStunden As Double
    Public Property Sonderfall As Integer
    Public Property Suchbegriff As String
    Public Property Telefon As String
#End Region

End Class
End Namespace
