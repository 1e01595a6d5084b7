' Maps old-style country letters, as used on vehicle plates, to ISO country codes, or optionally
' to a language-region tag. Input that is unknown, empty or Nothing yields an empty string.
Namespace Common.VB.Classes
    Public Class Laenderkennung
        ''' <summary>
        ''' Verwandelt eine Traditionelle Länderkennung in einen ISO-Code
        ''' </summary>
        ''' <param name="pstrNKZ">Der Alte Code</param>
        ''' <param name="pbolAddLanguage">Soll automatisch eine Sprache mit angehangen werden. Der Defaultwert ist False.</param>
        Public Shared Function NKZToISOCode(ByVal pstrNKZ As String, Optional pbolAddLanguage As Boolean = False) As String

            ' Preset result, which stays in place when the input is empty or matches no case.
            NKZToISOCode = ""
            If String.IsNullOrEmpty(pstrNKZ) = False Then
                ' The input is trimmed and upper-cased first, so " fl " matches FL and gives LI,
                ' or de-LI when pbolAddLanguage is True.
                Select Case pstrNKZ.ToUpper.Trim
                    Case "A"
                        NKZToISOCode = If(pbolAddLanguage = True, "de-AT", "AT")
                    Case "FL"
                        NKZToISOCode = If(pbolAddLanguage = True, "de-LI", "LI")
                    Case "L"
                        NKZToISOCode = If(pbolAddLanguage = True, "de-LU", "LU")
                    Case "CH"
                        NKZToISOCode = If(pbolAddLanguage = True, "de-CH", "CH")
                    ' Belgium is paired with French as its language.
                    Case "B"
                        NKZToISOCode = If(pbolAddLanguage = True, "fr-BE", "BE")
                    Case "F"
                        NKZToISOCode = If(pbolAddLanguage = True, "fr-FR", "FR")
                    Case "D"
                        NKZToISOCode = If(pbolAddLanguage = True, "de-DE", "DE")
                    Case "DK"
                        NKZToISOCode = If(pbolAddLanguage = True, "da-DK", "DK")
                    Case "I"
                        NKZToISOCode = If(pbolAddLanguage = True, "it-IT", "IT")
                End Select
            End If

        End Function

    End Class
End Namespace
