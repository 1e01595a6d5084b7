Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Namespace Classes
    Partial Public MustInherit Class CSVTabelleBase
        Implements Interfaces.ITabelle

#Region "private Konstanten und Variablen"

        Private _DateiZeichensatz As Encoding = Encoding.UTF8
        Private _DatumsFormat As String = "dd.MM.yyyy"
        Private _DezimalPunkt As String = ","
        Private _FeldBeschreibungen As List(Of Interfaces.IFeldbeschreibung) = Nothing
        Private _MitSpaltenkopf As Boolean = True
        Private _Tabelle As New List(Of Dictionary(Of String, Object))
        Private _TausenderPunkt As String = ""
        Private _Trennzeichen As String = ";"

#End Region

#Region "public Properties"

        Public Property DateiZeichensatz As Encoding
            Get
                Return _DateiZeichensatz
            End Get
            Set(value As Encoding)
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

        Public Property DezimalPunkt As String
            Get
                Return _DezimalPunkt
            End Get
            Set(value As String)
                _DezimalPunkt = value
            End Set
        End Property

        Public ReadOnly Property FeldBeschreibungen As List(Of Interfaces.IFeldbeschreibung)
            Get
                ' Loaded on first access and cached. If GetFeldBeschreibungen returns Nothing, it
                ' is called again on every access.
                If IsNothing(_FeldBeschreibungen) Then _FeldBeschreibungen = GetFeldBeschreibungen()
                Return _FeldBeschreibungen
            End Get
        End Property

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

        Public Property Trennzeichen As String
            Get
                Return _Trennzeichen
            End Get
            Set(value As String)
                _Trennzeichen = value
            End Set
        End Property

#End Region

#Region "protected functions"

        ''' <summary>
        ''' erzeugt einen (zur Ausgabe in Datei geeigneten) langen String mit allen Feldbeschreibungen und Tabellenzeilen
        ''' </summary>
        ''' <returns></returns>
        Protected Overridable Function DateiTextErzeugen() As String
            Dim strDateiText As String = ""
            Try
                ' Header names are written as they are, without quotes and without removing the
                ' separator.
                Dim strLine As String = ""
                ' falls die erste Zeile Spaltenbezeichnungen enthalten soll
                If MitSpaltenkopf Then strLine = strLine & String.Join(Trennzeichen, FeldBeschreibungen.Select(Function(fb As Interfaces.IFeldbeschreibung) fb.Feldname)) & vbCrLf

                ' jede Tabellenzeile als Text-Zeile aufreihen
                For ZeileNr As Integer = 0 To Tabelle.Count - 1
                    Dim dict As Dictionary(Of String, Object) = Tabelle(ZeileNr)
                    Dim strTabellenzeile As String = ""
                    ' die Zeile anhand der Beschreibung Feld für Feld erzeugen
                    For SpaltenNr As Integer = 0 To FeldBeschreibungen.Count - 1
                        Dim FeldBeschreibung As Interfaces.IFeldbeschreibung = FeldBeschreibungen(SpaltenNr)
                        Dim ObjectFeldText As Object = Nothing
                        ' A row without this key, or with Nothing stored under it, leaves the
                        ' value Nothing and gives an empty field. Keys that are not in
                        ' FeldBeschreibungen are ignored.
                        dict.TryGetValue(FeldBeschreibung.Feldname, ObjectFeldText)
                        strTabellenzeile = strTabellenzeile & FeldTextErzeugen(FeldBeschreibung, ObjectFeldText)
                        ' eine Trennung nach jedem Feld bis auf das Letzte
                        If SpaltenNr < FeldBeschreibungen.Count - 1 Then strTabellenzeile = strTabellenzeile & Trennzeichen
                    Next
                    strLine = strLine & strTabellenzeile
                    'Trenner nach der Zeile bis auf die letzte
                    If ZeileNr < Tabelle.Count - 1 Then strLine = strLine & vbCrLf
                Next
                strDateiText = strLine
            Catch ex As Exception
                ' Any exception, for example from CDate or CDbl on a value they cannot convert, is
                ' passed on, so InDateiSchreiben shows it and leaves the file as it was.
                Throw
            End Try
            Return strDateiText
        End Function

        ''' <summary>
        ''' erzeugt einen von Beschreibung und Format abhängigen Text (eine Zelle einer Zeile) zur Ausgabe in einer Datei
        ''' </summary>
        ''' <param name="pFieldDef">        Feldbeschreibung</param>
        ''' <param name="pFeldWert">        Feldwert, der zu formatieren ist </param>
        ''' <returns></returns>
        Protected Overridable Function FeldTextErzeugen(pFieldDef As Interfaces.IFeldbeschreibung, pFeldWert As Object) As String
            Dim strFieldText As String = ""
            ' A Typ other than Datum, Text or Zahl yields an empty field, which is still followed
            ' by its separator.
            Select Case pFieldDef.Typ
                Case "Datum"
                    Dim strDate As String = ""
                    If Not IsNothing(pFeldWert) Then
                        ' CDate converts strings using the current culture.
                        Dim datWert As Date = CDate(pFeldWert)
                        strDate = datWert.ToString(DatumsFormat)
                        If pFieldDef.MaxLaenge > 0 Then strDate = Left(strDate, pFieldDef.MaxLaenge)
                    End If
                    strFieldText = strDate

                Case "Text"
                    Dim strZellenText As String = ""
                    If Not IsNothing(pFeldWert) Then
                        ' Keine Zeilenumbrüche, Return im Text zulassen
                        ' ganz kurz: alle zeilenumbrüche auf vbcr setzen, dann durch Leerzeichen ersetzen
                        strZellenText = pFeldWert.ToString.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, " ")
                        strZellenText = strZellenText.Replace(Trennzeichen, " ")
                        ' Truncation runs after the replacements and before the quotes are added,
                        ' so MaxLaenge counts only the cleaned text. A MaxLaenge of 0 or less
                        ' means no limit.
                        If pFieldDef.MaxLaenge > 0 Then strZellenText = Left(strZellenText, pFieldDef.MaxLaenge)
                    End If
                    ' Double quotes inside the text become apostrophes, so the field needs no
                    ' escaping. A missing value still gives an empty quoted field, while Datum and
                    ' Zahl give nothing at all.
                    strFieldText = """" & strZellenText.Replace("""", "'") & """"

                Case "Zahl"
                    Dim strZelle As String = ""
                    If Not IsNothing(pFeldWert) Then
                        Dim doubleFeldWert As Double = CDbl(pFeldWert)
                        ' The "N" format rounds to NKS decimals and groups thousands the de-DE
                        ' way, with a dot for thousands and a comma for decimals, whatever the
                        ' current culture is.
                        strZelle = doubleFeldWert.ToString("N" & pFieldDef.NKS.ToString, CultureInfo.CreateSpecificCulture("de-DE"))
                        ' The dot is replaced before the comma, so a DezimalPunkt of "." is not
                        ' changed again, but a TausenderPunkt containing "," would be turned into
                        ' DezimalPunkt by the second step. Example with the defaults and NKS 2:
                        ' 1234.5 gives "1.234,50", then "1234,50".
                        strZelle = strZelle.Replace(".", TausenderPunkt).Replace(",", DezimalPunkt)
                    End If
                    strFieldText = strZelle
            End Select
            Return strFieldText
        End Function

        ''' <summary>
        ''' erzeugt in der übergebenen Datei eine Tabelle 
        '''  in der Spalten-Reihenfolge der erzeugenden ClassInstance
        ''' </summary>
        ''' <param name="pstrDateiPfad">    Pfad und Name der DateiAusgabe </param>
        Protected Sub InDateiSchreiben(pstrDateiPfad As String)
            Try
                ' The read-only flag is cleared first because File.WriteAllText throws on a
                ' read-only file, and it is not set again afterwards. For a file that does not
                ' exist yet this returns False, and that result is ignored.
                FileHelper.SetFileAttributeReadOnly(pstrDateiPfad, False)
                Dim strDateiText As String = DateiTextErzeugen()
                ' With the default Encoding.UTF8 the file starts with a UTF-8 byte order mark, and
                ' any earlier content is replaced.
                File.WriteAllText(pstrDateiPfad, strDateiText, DateiZeichensatz)
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

#End Region

#Region "interface implementations"

        Private Sub ITabelle_AusDateiLesen(pstrDateiPfad As String) Implements Interfaces.ITabelle.AusDateiLesen
            AusDateiLesen(pstrDateiPfad)
        End Sub

        ''' <summary>
        ''' The list returned here sets the columns and their order, both in every line and in the
        ''' header.
        ''' </summary>
        Protected MustOverride Function GetFeldBeschreibungen() As List(Of Interfaces.IFeldbeschreibung)

        Private Sub ITabelle_InDateiSchreiben(pstrDateiPfad As String) Implements Interfaces.ITabelle.InDateiSchreiben
            InDateiSchreiben(pstrDateiPfad)
        End Sub

#End Region

    End Class
End Namespace
