' Converts a short country code such as "A", "CH" or "D" into a two-letter ISO country code, or,
' with pbolAddLanguage, into a culture name such as "de-AT".
Namespace Common.VB.Classes
Public Class Laenderkennung
  Public Shared Function NKZToISOCode(
    pstrNKZ As String,
    Optional pbolAddLanguage As Boolean = False) As String
    Dim strISOCode = ""

    If Not String.IsNullOrEmpty(pstrNKZ) Then
      ' The code is upper-cased and trimmed, so " fl " with pbolAddLanguage gives "de-LI". An
      ' unknown, empty or Nothing code returns "".
      Select Case pstrNKZ.ToUpper().Trim()
        Case "A" : strISOCode = If(pbolAddLanguage, "de-AT", "AT")
        Case "FL" : strISOCode = If(pbolAddLanguage, "de-LI", "LI")
        Case "L" : strISOCode = If(pbolAddLanguage, "de-LU", "LU")
        Case "CH" : strISOCode = If(pbolAddLanguage, "de-CH", "CH")
        Case "B" : strISOCode = If(pbolAddLanguage, "fr-BE", "BE")
        Case "F" : strISOCode = If(pbolAddLanguage, "fr-FR", "FR")
        Case "D" : strISOCode = If(pbolAddLanguage, "de-DE", "DE")
        Case "DK" : strISOCode = If(pbolAddLanguage, "da-DK", "DK")
        Case "I" : strISOCode = If(pbolAddLanguage, "it-IT", "IT")
      End Select
    End If

    Return strISOCode
  End Function
End Class
End Namespace
