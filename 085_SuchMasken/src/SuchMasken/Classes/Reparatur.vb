' Holds one repair record as read from the Repara Vormaske view, with the comments above each
' property naming the source table. Most properties are plain values. BAdresse cleans the raw
' address text when it is set. ProjektStatus turns the free-text Status into an EnumProjektStatus
' value and caches the result until Status is set again.
Namespace SuchMasken.Classes

    Public Class Reparatur
        'Repara/Positionen
        Public Property AuszuführendeArbeiten() As String
        'Repara/Projekte
        Public Property Bemerkung() As String
        'Projekte
        Public Property Bestellzeichen() As String
        'Positionen
        Public Property Endwert() As Double
        'Projekte
        Public Property GutschriftNr() As String
        'Projekte
        Public Property HName1() As String
        'Projekte
        Public Property HName2() As String
        'Projekte
        Public Property HNr() As String
        'Projekte
        Public Property HOrt() As String
        'Projekte
        Public Property HPLZ() As String
        'Projekte
        Public Property HTelefon() As String
        'Projekte
        Public Property RechnungsNr() As String
        'Repara/Positionen
        Public Property RecordNr() As Integer
        'Repara/Positionen
        Public Property RepBDatum() As Nullable(Of Date)
        'Repara/Positionen
        Public Property RepBName() As String
        'Repara/Positionen
        Public Property RepEDatum() As Nullable(Of Date)
        'Repara/Positionen
        Public Property RepEName() As String
        'Repara/Positionen
        Public Property RepNr() As String
        'Repara/Positionen
        Public Property RepSuchbegriff() As String
        'Projekte
        Public Property BAdresse() As String
            Get
                Return _BAdresse
            End Get
            Set(ByVal value As String)
                ' A null value is treated as an empty string, so the getter never returns Nothing.
                Dim strBAdresse As String = If(value, "")

                ' DB-Bug: [Projekte].[BAdresse] hat das Format ";D-00000 Ort;\x83Name\x83Straße 1",
                ' wobei \x83 und \x84 jeweils für EIN unsichtbares Zeichen stehen
                ' und "》" in Excel als Hochkommata erscheint, aber in Wirklichkeit ein ASCII(187) oder Unicode == U+00BB "»"
                ' Also reicht es, die ersten 2 "Worte" zu killen

                Dim lngInd As Integer = strBAdresse.IndexOf("»")
                ' Without a "»" the whole text is kept unchanged. With one, Mid is 1-based, so
                ' lngInd + 2 starts just after it: for "ab»cd", IndexOf gives 2 and Mid(…, 4)
                ' gives "cd".
                If lngInd >= 0 Then
                    strBAdresse = Mid(strBAdresse, lngInd + 2)
                End If

                ' All line-break forms become a single vbCr, then leading and trailing vbCr are
                ' removed. For example, "Name\r\nStraße\n" becomes "Name\rStraße".
                _BAdresse = strBAdresse.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(vbCr)
            End Set
        End Property
        ''' <summary>
        ''' Starts empty, so an object that never had BAdresse set also returns "" rather than
        ''' Nothing.
        ''' </summary>
        Private _BAdresse As String = ""

        ''' <summary>
        ''' Read-only and derived from Status; it is computed on the first read after each change to
        ''' Status.
        ''' </summary>
        Public Overloads ReadOnly Property ProjektStatus() As EnumProjektStatus
            Get
                ' The mapping runs only when the cache is empty, so repeated reads do not repeat
                ' the string comparisons.
                If Not _ProjektStatus.HasValue Then
                    Select Case Status
                        Case "Erfassung"
                            _ProjektStatus = EnumProjektStatus.Erfassung
                        Case "Angebot gedruckt"
                            _ProjektStatus = EnumProjektStatus.Angebot
                        Case "Auftragsbestätigung gedruckt"
                            _ProjektStatus = EnumProjektStatus.Auftragsbestätigung
                        Case "Arbeitsauftrag gedruckt"
                            _ProjektStatus = EnumProjektStatus.Arbeitsauftrag
                        Case "in Bearbeitung"
                            _ProjektStatus = EnumProjektStatus.Bearbeitung
                        Case "Lieferschein gedruckt"
                            _ProjektStatus = EnumProjektStatus.Lieferschein
                        Case "Arbeiten abgeschlossen"
                            _ProjektStatus = EnumProjektStatus.ArbeitenAbgeschlossen
                        Case "Rechnung gedruckt"
                            _ProjektStatus = EnumProjektStatus.Schlußrechnung
                        Case "Gutschrift gedruckt"
                            _ProjektStatus = EnumProjektStatus.Gutschrift
                        Case "Absage"
                            _ProjektStatus = EnumProjektStatus.Absage
                        ' Any status text not listed above, including the empty default, maps to
                        ' Kein, so Value below always has a value.
                        Case Else
                            _ProjektStatus = EnumProjektStatus.Kein
                    End Select
                End If
                Return _ProjektStatus.Value
            End Get
        End Property

        'Repara/Projekte
        Public Property Status() As String
            Get
                Return _Status
            End Get
            Set(ByVal value As String)
                _Status = If(value, "")
                ' Clearing the cache here makes the next read of ProjektStatus map the new text.
                _ProjektStatus = Nothing
            End Set
        End Property
        Private _Status As String = ""
        ''' <summary>
        ''' Nothing means "not computed yet", not "no status".
        ''' </summary>
        Private _ProjektStatus As Nullable(Of EnumProjektStatus) = Nothing
    End Class

End Namespace
