' Base for tables exchanged as delimited text: rows are dictionaries keyed by the field names that
' a subclass supplies through GetFeldBeschreibungen, and the order of that list is the column
' order. AusDateiLesen parses a file into such rows and replaces Tabelle with them.
' InDateiSchreiben turns Tabelle back into text through DateiTextErzeugen, which formats each
' value with FeldTextErzeugen according to the field's Typ. Filling Tabelle from the database and
' writing to it are left to subclass overrides.
Imports Common.VB.Classes
Imports Interfaces
Imports Microsoft.VisualBasic.FileIO

Namespace Classes
Public MustInherit Class CSVTabelleBase
    Implements ITabelle

    Private _DateiZeichensatz As System.Text.Encoding = System.Text.Encoding.UTF8
    Private _DatumsFormat As String = "dd.MM.yyyy"
    Private _DezimalPunkt As String = ","
    Private _FeldBeschreibungen As List(Of Interfaces.IFeldbeschreibung) = Nothing
    Private _MitSpaltenkopf As Boolean = False
    Private _Tabelle As New List(Of Dictionary(Of String, Object))
    Private _TausenderPunkt As String = ""
    Private _Trennzeichen As String = ";"

    Public Property DezimalPunkt As String
        Get
            Return _DezimalPunkt
        End Get
        Set(value As String)
            _DezimalPunkt = value
        End Set
    End Property

    Public Property Trennzeichen As String
        Get
            Return _Trennzeichen
        End Get
        Set(value As String)
            _Trennzeichen = value
        End Set
    End Property

    Public Property DateiZeichensatz As System.Text.Encoding
        Get
            Return _DateiZeichensatz
        End Get
        Set(value As System.Text.Encoding)
            _DateiZeichensatz = value
        End Set
    End Property

    Public Property DatumsFormat As String
        Get
            Return _DatumsFormat
        End Get
        Set(value As String)
            _DatumsFormat = value
        End Set
    End Property

    Public ReadOnly Property FeldBeschreibungen As List(Of Interfaces.IFeldbeschreibung)
        Get
            ' Calls the subclass override once and caches its list for the life of the object.
            If IsNothing(_FeldBeschreibungen) Then
                _FeldBeschreibungen = GetFeldBeschreibungen()
            End If

            Return _FeldBeschreibungen
        End Get
    End Property
    Protected MustOverride Function GetFeldBeschreibungen() As List(Of IFeldbeschreibung)

    Public Property MitSpaltenkopf As Boolean
        Get
            Return _MitSpaltenkopf
        End Get
        Set(value As Boolean)
            _MitSpaltenkopf = value
        End Set
    End Property

    Public ReadOnly Property Tabelle As List(Of Dictionary(Of String, Object))
        Get
            Return _Tabelle
        End Get
    End Property
    Public Property TausenderPunkt As String
        Get
            Return _TausenderPunkt
        End Get
        Set(value As String)
            _TausenderPunkt = value
        End Set
    End Property

    ''' <summary>
    ''' Maps fields by position, giving the i-th value of a line the name of the i-th description. A
    ''' longer line throws from Item, a shorter one just lacks the later keys, and a duplicate
    ''' Feldname throws from Add. Values stay strings.
    ''' </summary>
    Protected Function AusDateiLesen(ByVal pstrDateiPfad As String) As List(Of Dictionary(Of String, Object)) Implements ITabelle.AusDateiLesen
        Dim lstFeldBeschreibungen = GetFeldBeschreibungen()
        Dim lstRows As New List(Of Dictionary(Of String, Object))
        ' The parser's default quote handling strips the double quotes that FeldTextErzeugen puts
        ' around Text fields; DateiZeichensatz is not passed to it.
        Using csvEinlesungParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(pstrDateiPfad) With {
                    .Delimiters = {Trennzeichen},
                    .TextFieldType = FieldType.Delimited
                }

        ' The header line is skipped unread, so its names are not checked against the
        ' descriptions.
        If MitSpaltenkopf AndAlso Not csvEinlesungParser.EndOfData Then
            csvEinlesungParser.ReadLine()
        End If

        While Not csvEinlesungParser.EndOfData
            Dim data = csvEinlesungParser.ReadFields.ToList
            Dim row As New Dictionary(Of String, Object)

            For i As Integer = 0 To data.Count - 1
                Dim fld = lstFeldBeschreibungen.Item(i)
                Dim wert As String = data.Item(i)

                row.Add(fld.Feldname, wert)
            Next

            lstRows.Add(row)
        End While
        End Using

        ' Tabelle is replaced only after the whole file has been parsed, so an exception part way
        ' through leaves the previous rows in place.
        _Tabelle = lstRows

        Return lstRows
    End Function

    Protected Overridable Function DateiTextErzeugen() As String
        Dim strDateiInhalt As String = ""

        If MitSpaltenkopf Then
            strDateiInhalt &= String.Join(Trennzeichen, FeldBeschreibungen.Select(Function(fb) fb.Feldname)) & vbNewLine
        End If

        ' Grows the shared total by one less than the row count while the loop advances
        ' CurrentStep once per row: 10 rows add 9 to StepsCount and 10 to CurrentStep.
        AlvaRiaModel.Progress.StepsCount += Tabelle.Count - 1

        For i As Integer = 0 To Tabelle.Count - 1
            Dim row = Tabelle.Item(i)
            Dim rowText As String = ""

            AlvaRiaModel.Progress.CurrentStep += 1

            For x As Integer = 0 To FeldBeschreibungen.Count - 1
                Dim fieldDef = FeldBeschreibungen.Item(x)
                Dim wert As Object = Nothing

                ' A key missing from the row leaves wert as Nothing, which becomes an empty field,
                ' or a pair of quotes for Text.
                row.TryGetValue(fieldDef.Feldname, wert)

                rowText &= FeldTextErzeugen(fieldDef, wert)

                If x < FeldBeschreibungen.Count - 1 Then
                    rowText &= Trennzeichen
                End If
            Next

            strDateiInhalt &= rowText

            ' No line break follows the last row, while the header line always ends in one.
            If i < Tabelle.Count - 1 Then
                strDateiInhalt &= vbNewLine
            End If
        Next

        Return strDateiInhalt
    End Function
    ''' <summary>
    ''' Typ is matched case-sensitively against Datum, Text and Zahl; any other value yields an
    ''' empty field.
    ''' </summary>
    Protected Overridable Function FeldTextErzeugen(ByVal pFieldDef As Interfaces.IFeldbeschreibung, ByVal pFeldWert As Object) As String
        Dim fieldText As String = ""

        Select Case pFieldDef.Typ
            Case "Datum"
                Dim wertText As String = ""

                If Not IsNothing(pFeldWert) Then
                    Dim wertDate As Date = CDate(pFeldWert)
                    wertText = (wertDate).ToString(DatumsFormat)
                    If pFieldDef.MaxLaenge > 0 Then wertText = Left(wertText, pFieldDef.MaxLaenge)
                End If

                fieldText = wertText
            Case "Text"
                Dim wertText As String = ""

                If Not IsNothing(pFeldWert) Then
                    ' A CrLf becomes a single Cr before the lone Lf and Cr characters are
                    ' replaced, so a Windows line break turns into one space rather than two.
                    wertText = pFeldWert.ToString.
                        Replace(ControlChars.CrLf, ControlChars.Cr).
                        Replace(ControlChars.Lf, ControlChars.Cr).
                        Replace(ControlChars.Cr, " ")

                    wertText = wertText.Replace(Trennzeichen, " ")

                    If pFieldDef.MaxLaenge > 0 Then wertText = Left(wertText, pFieldDef.MaxLaenge)
                End If

                ' Quotes are added after truncation and so do not count toward MaxLaenge; embedded
                ' double quotes become single quotes.
                fieldText = """" & wertText.Replace("""", "'") & """"
            Case "Zahl"
                Dim wertText As String = ""

                If Not IsNothing(pFeldWert) Then
                    Dim wertDbl As Double = CDbl(pFeldWert)
                    ' With de-DE, 1234.5 and NKS 2 format as 1.234,50, which the default empty
                    ' TausenderPunkt and comma DezimalPunkt turn into 1234,50.
                    wertText = wertDbl.ToString("N" & pFieldDef.NKS.ToString, Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
                    wertText = wertText.Replace(".", TausenderPunkt).Replace(",", DezimalPunkt)
                End If

                fieldText = wertText
        End Select

        Return fieldText
    End Function

    ''' <summary>
    ''' Fills Tabelle from the database; each exporting table overrides it.
    ''' </summary>
    Protected Overridable Function AusDBLesen() As AlvaRiaResult Implements ITabelle.AusDBLesen
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Writes records read from a file to the database; each importing table overrides it.
    ''' </summary>
    Protected Overridable Sub InDBSchreiben(ByVal plstImportBuchungen As List(Of Dictionary(Of String, Object))) Implements ITabelle.InDBSchreiben
        Throw New NotImplementedException()
    End Sub

    Protected Sub InDateiSchreiben(ByVal pstrDateiPfad As String) Implements ITabelle.InDateiSchreiben
        FileHelper.SetFileAttributeReadOnly(pstrDateiPfad, False)

        ' The whole text is built before WriteAllText runs, so an exception while formatting a
        ' value leaves the file's content unchanged.
        Dim strDateiContent As String = DateiTextErzeugen()

        ' Any existing content is replaced; with the default Encoding.UTF8 a byte order mark is
        ' written at the start.
        IO.File.WriteAllText(pstrDateiPfad, strDateiContent, DateiZeichensatz)
    End Sub

End Class
End Namespace
