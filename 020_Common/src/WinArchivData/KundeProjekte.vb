' Plain data holder with no logic: project number, description and search term, plus the
' H-prefixed number, name and address fields.
Namespace WinArchivData
Public Class KundeProjekte

    Public Property PrjNr As String
    Public Property PrjBezeichnung As String
    Public Property PrjSuchbegriff As String

    'Haft(Veranlasser):
    Public Property HNr As String
    Public Property HName1 As String
    Public Property HStraße As String
    Public Property HPLZ As String
    Public Property HOrt As String

End Class
End Namespace
