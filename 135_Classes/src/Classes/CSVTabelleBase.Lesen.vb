Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Namespace Classes
    ''' <summary>
    ''' Rest of CSVTabelleBase: reading a file into Tabelle and the database side that each table
    ''' overrides.
    ''' </summary>
    Partial Public MustInherit Class CSVTabelleBase

        ''' <summary>
        ''' Füllt Tabelle aus der Datenbank (von jeder Tabelle überschrieben).
        ''' </summary>
        Protected Overridable Sub AusDBLesen()
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Schreibt Tabelle in die Datenbank (von jeder importierbaren Tabelle überschrieben).
        ''' </summary>
        Protected Overridable Sub InDBSchreiben()
            Throw New NotImplementedException()
        End Sub

        ''' <summary>
        ''' Liest die Datei in Tabelle: ein Dictionary je Zeile, Feldname -> Text, Spalten in der
        ''' Reihenfolge der FeldBeschreibungen. Mit Spaltenkopf beginnen die Daten nach der Zeile mit
        ''' den Feldnamen (davor stehende Kopfzeilen, z.B. der DATEV-Header, werden übersprungen).
        ''' </summary>
        Protected Sub AusDateiLesen(pstrDateiPfad As String)
            Tabelle.Clear()
            Dim strFeldnamen As String() = FeldBeschreibungen.Select(Function(fb) fb.Feldname).ToArray()
            Dim bolDaten As Boolean = Not MitSpaltenkopf
            Using objParser As New TextFieldParser(pstrDateiPfad, DateiZeichensatz)
                objParser.TextFieldType = FieldType.Delimited
                objParser.Delimiters = {Trennzeichen}
                objParser.HasFieldsEnclosedInQuotes = True
                While Not objParser.EndOfData
                    Dim lngZeile As Long = objParser.LineNumber
                    Dim strFelder As String() = objParser.ReadFields()
                    If Not bolDaten Then
                        bolDaten = strFelder.SequenceEqual(strFeldnamen)
                        Continue While
                    End If
                    If strFelder.Length > strFeldnamen.Length Then
                        Throw New MalformedLineException(String.Format("Zeile {0}: {1} Felder statt {2}.", lngZeile, strFelder.Length, strFeldnamen.Length), lngZeile)
                    End If
                    Dim dctZeile As New Dictionary(Of String, Object)
                    For intSpalte As Integer = 0 To strFelder.Length - 1
                        dctZeile(strFeldnamen(intSpalte)) = strFelder(intSpalte)
                    Next
                    Tabelle.Add(dctZeile)
                End While
            End Using
            If Not bolDaten Then Throw New InvalidDataException("Spaltenkopf nicht gefunden: " & pstrDateiPfad)
        End Sub

        Private Sub ITabelle_AusDBLesen() Implements Interfaces.ITabelle.AusDBLesen
            AusDBLesen()
        End Sub

        Private Sub ITabelle_InDBSchreiben() Implements Interfaces.ITabelle.InDBSchreiben
            InDBSchreiben()
        End Sub

    End Class
End Namespace
