' Converts between a list of ImportHistorienEintrag objects and a text of one line per entry, each
' line holding semicolon-separated Key=Value pairs. TextEinlesen splits the text into lines and
' parses each into Einträge, while TextErzeugen formats each entry and joins the lines. Dates and
' booleans are formatted and parsed with the current culture in both directions.
Namespace Classes
    Public Class ImportHistorienTextProcessor

        Public Sub New()
            Einträge = New List(Of ImportHistorienEintrag)
        End Sub

        Public Property Einträge As List(Of ImportHistorienEintrag)

        Private Function EintragAusTextErzeugen(ByVal pstrEintragText As String) As ImportHistorienEintrag
            If String.IsNullOrEmpty(pstrEintragText) Then
                Throw New ArgumentException(String.Format("{0} leer", NameOf(pstrEintragText)), NameOf(pstrEintragText))
            End If

            Dim astrWerte As String() = pstrEintragText.Split(";"c)
            ' Each pair is split at its first '=', so "Bereiche=a=b" gives key Bereiche and value
            ' a=b; a pair without '=' makes Substring throw, and a repeated key makes ToDictionary
            ' throw.
            Dim dicWerte As Dictionary(Of String, String) = astrWerte.ToDictionary(Function(key As String) key.Substring(0, key.IndexOf("=")),
                                                                                  Function(value As String) value.Substring(value.IndexOf("=") + 1, value.Length - value.IndexOf("=") - 1))

            ' Every one of the twelve keys must be present or the lookup throws; empty date values
            ' become Nothing, while FirmenNr and the two flags must hold text that CInt and CBool
            ' accept, such as 12 and True.
            Dim eintrag As New ImportHistorienEintrag With {
                .Aktion = dicWerte("Aktion"),
                .ImportStart = If(Not String.IsNullOrEmpty(dicWerte("ImportStart")), CDate(dicWerte("ImportStart")), New Date?()),
                .ImportEnde = If(Not String.IsNullOrEmpty(dicWerte("ImportEnde")), CDate(dicWerte("ImportEnde")), New Date?()),
                .FirmenNr = CInt(dicWerte("FirmenNr")),
                .FirmenName = dicWerte("FirmenName"),
                .DokumenteAb = If(Not String.IsNullOrEmpty(dicWerte("DokumenteAb")), CDate(dicWerte("DokumenteAb")), New Date?()),
                .DokumenteBis = If(Not String.IsNullOrEmpty(dicWerte("DokumenteBis")), CDate(dicWerte("DokumenteBis")), New Date?()),
                .OrdnerAnlegen = CBool(dicWerte("OrdnerAnlegen")),
                .OcrTexterkennung = CBool(dicWerte("OcrTexterkennung")),
                .Bereiche = dicWerte("Bereiche"),
                .Kategorien = dicWerte("Kategorien"),
                .Benutzer = dicWerte("Benutzer")
            }

            Return eintrag
        End Function

        Public Sub EintragHinzufügen(ByVal pEintrag As ImportHistorienEintrag)
            If IsNothing(pEintrag) Then
                Throw New ArgumentNullException(NameOf(pEintrag))
            End If

            Einträge.Add(pEintrag)
        End Sub

        Private Function TextAusEintragErzeugen(ByVal pEintrag As ImportHistorienEintrag) As String
            If IsNothing(pEintrag) Then
                Throw New ArgumentNullException(NameOf(pEintrag))
            End If

            ' Nullable dates without a value format as empty text, which the parser turns back
            ' into Nothing.
            Return String.Format("Aktion={0};ImportStart={1};ImportEnde={2};FirmenNr={3}", pEintrag.Aktion, pEintrag.ImportStart, pEintrag.ImportEnde, pEintrag.FirmenNr) &
                String.Format(";FirmenName={0};DokumenteAb={1};DokumenteBis={2};OrdnerAnlegen={3}", pEintrag.FirmenName, pEintrag.DokumenteAb, pEintrag.DokumenteBis, pEintrag.OrdnerAnlegen) &
                String.Format(";OcrTexterkennung={0};Bereiche={1};Kategorien={2};Benutzer={3}", pEintrag.OcrTexterkennung, pEintrag.Bereiche, pEintrag.Kategorien, pEintrag.Benutzer)
        End Function

        Public Sub TextEinlesen(ByVal pstrText As String)
            ' Cleared first, so null or empty text leaves no entries; if a line fails to parse,
            ' the entries read before it stay in the list.
            Einträge.Clear()

            If Not String.IsNullOrEmpty(pstrText) Then
                ' CRLF and lone LF are both turned into CR before splitting, so any line ending
                ' works; an empty line, such as after a trailing newline, reaches the parser and
                ' throws.
                Dim astrZeilen As String() = pstrText.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr(0))

                For Each strZeile As String In astrZeilen
                    Dim eintrag As ImportHistorienEintrag = EintragAusTextErzeugen(strZeile)
                    EintragHinzufügen(eintrag)
                Next
            End If
        End Sub

        Public Function TextErzeugen() As String
            Dim sbText As New System.Text.StringBuilder()

            For i As Integer = 0 To Einträge.Count - 1
                Dim strZeile As String = TextAusEintragErzeugen(Einträge(i))
                sbText.Append(strZeile)

                ' The line break is written only between entries, so there is no trailing newline
                ' that would become an empty line on reading.
                If i < Einträge.Count - 1 Then
                    sbText.AppendLine()
                End If
            Next

            Return sbText.ToString()
        End Function
    End Class
End Namespace
