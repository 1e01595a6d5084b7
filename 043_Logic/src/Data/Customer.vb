' Plain data holder for one customer record; Supplier has the identical set of properties.
Namespace Data
Public Class Customer
    Public Property KundenNr As String
    Public Property Name1 As String
    Public Property Ort As String
    Public Property PLZ1 As String
    Public Property Straße As String
    Public Property UStID As String
End Class
End Namespace
