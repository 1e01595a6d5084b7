' Base for CSV tables that carry a DATEV data category and a header, and that format each field
' value as text according to the field's type. Subclasses supply the header through
' HeaderErzeugen, and the first read of Header builds it and caches it. A null value, or a type
' not matched below, gives empty text.
Imports System.Globalization
Imports System.Text
Namespace Classes
Public MustInherit Class PelsariaTabelleBase
  Inherits CSVTabelleBase

    Private _DATEVDatenkategorie As EnumDATEVDatenkategorie
    Private _Header As PelsariaHeader = Nothing

    Public ReadOnly Property DATEVDatenkategorie() As EnumDATEVDatenkategorie
        Get
            Return _DATEVDatenkategorie
        End Get
    End Property


    Public ReadOnly Property Header() As PelsariaHeader
        Get
            ' If HeaderErzeugen returns Nothing, it is called again on every read.
            If IsNothing(_Header) Then
                _Header = HeaderErzeugen()
            End If
            Return _Header
        End Get
    End Property

    Protected MustOverride Function HeaderErzeugen() As PelsariaHeader

    Public Sub New(ByVal penuDATEVDatenkategorie As EnumDATEVDatenkategorie)
        _DATEVDatenkategorie = penuDATEVDatenkategorie
        ' Files are written in the platform's default encoding.
        DateiZeichensatz = Encoding.Default
    End Sub

    Protected Overrides Function DateiTextErzeugen() As String
        Return MyBase.DateiTextErzeugen()
    End Function

    Protected Overrides Function FeldTextErzeugen(ByVal pFieldDef As Interfaces.IFeldbeschreibung, ByVal pFeldWert As Object) As String
        Dim TempText As String = ""
        Select Case pFieldDef.Typ
            Case "Datum"
                Dim t As String = ""
                If Not IsNothing(pFeldWert) Then
                    Dim d As Date = CDate(pFeldWert)
                    t = d.ToString(DatumsFormat)
                    ' A MaxLaenge of zero or less means no truncation.
                    If (pFieldDef.MaxLaenge > 0) Then
                        t = Left(t, pFieldDef.MaxLaenge)
                    End If
                End If
                TempText = t
            Case "Konto"
                Dim t As String = ""
                If Not IsNothing(pFeldWert) Then
                    t = CStr(pFeldWert)
                End If
                TempText = t
            Case "Text"
                Dim t As String = ""
                If Not IsNothing(pFeldWert) Then
                    t = CStr(pFeldWert)
                    ' Line endings are first normalised to CR, so CRLF, LF and CR each become one
                    ' space. Separators are also blanked so the text cannot split the field.
                    t = t.Replace(vbCrLf, vbCr)
                    t = t.Replace(vbLf, vbCr)
                    t = t.Replace(vbCr, " ")
                    t = t.Replace(Me.Trennzeichen, " ")
                    If (pFieldDef.MaxLaenge > 0) Then
                        t = Left(t, pFieldDef.MaxLaenge)
                    End If
                End If
                ' Double quotes become apostrophes.
                TempText = t.Replace("""", "'")
            Case "Zahl"
                Dim t = ""
                If Not IsNothing(pFeldWert) Then
                    Dim d As Double = CDbl(pFeldWert)
                    ' With NKS 2, the value 1234.5 gives "1.234,50" in de-DE.
                    t = d.ToString("N" & pFieldDef.NKS.ToString, CultureInfo.CreateSpecificCulture("de-DE"))
                    ' Splitting at the comma and replacing dots maps "1.234,50" to "1" &
                    ' TausenderPunkt & "234" & DezimalPunkt & "50".
                    t = String.Join(Me.DezimalPunkt, Array.ConvertAll(Of String, String)(t.Split(","c), Function(s As String) s.Replace(".", Me.TausenderPunkt)))
                End If
                TempText = t
            Case "Betrag"
                Dim t = ""
                If Not IsNothing(pFeldWert) Then
                    Dim d As Double = CDbl(pFeldWert)
                    t = d.ToString("N" & pFieldDef.NKS.ToString, CultureInfo.CreateSpecificCulture("de-DE"))
                    ' Amounts drop thousands grouping: "1.234,50" becomes "1234" & DezimalPunkt &
                    ' "50".
                    t = t.Replace(".", "").Replace(",", Me.DezimalPunkt)
                End If
                TempText = t
        End Select
        Return TempText
    End Function

End Class
End Namespace
