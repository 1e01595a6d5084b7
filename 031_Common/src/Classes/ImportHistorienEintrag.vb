' Holds one import history entry as plain properties; the nullable dates stay Nothing when the
' text line read by ImportHistorienTextProcessor has an empty value for them.
Namespace Classes
    Public Class ImportHistorienEintrag
        Public Property Aktion As String
        Public Property ImportStart As Date?
        Public Property ImportEnde As Date?
        Public Property FirmenNr As Integer
        Public Property FirmenName As String
        Public Property DokumenteAb As Date?
        Public Property DokumenteBis As Date?
        Public Property OrdnerAnlegen As Boolean
        Public Property OcrTexterkennung As Boolean
        Public Property Bereiche As String
        Public Property Kategorien As String
        Public Property Benutzer As String
    End Class
End Namespace
