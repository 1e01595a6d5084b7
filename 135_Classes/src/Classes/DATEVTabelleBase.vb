' Abstract base for CSV tables that write a header line above the rows that CSVTabelleBase
' produces. The version and data category are fixed in the constructor. The header object is built
' lazily, once, through the subclass's HeaderErzeugen, the first time Header is read, which
' normally happens inside DateiTextErzeugen. FeldTextErzeugen turns each value into text by the
' field's Typ string: dates, account numbers, quoted text, numbers and amounts, each formatted
' with the table's separator settings.
Imports Common.VB.Dialogs
Imports Interfaces

Namespace Classes

    Public MustInherit Class DATEVTabelleBase
        Inherits CSVTabelleBase

#Region "Constructors"

        ''' <summary>
        ''' Version and category can only be set here. Encoding.Default depends on the machine and
        ''' runtime, so the bytes of the written file can differ between systems.
        ''' </summary>
        Sub New(penuDATEVVersion As EnumDATEVVersion, penuDATEVDatenkategorie As EnumDATEVDatenkategorie)
            _DATEVVersion = penuDATEVVersion
            _DATEVDatenkategorie = penuDATEVDatenkategorie
            Me.DateiZeichensatz = System.Text.Encoding.Default
        End Sub

#End Region 'Constructors

#Region "Fields"

        Private _DATEVDatenkategorie As EnumDATEVDatenkategorie
        Private _DATEVVersion As EnumDATEVVersion

#End Region 'Fields

#Region "Properties"

        Public ReadOnly Property DATEVDatenkategorie As EnumDATEVDatenkategorie
            Get
                Return _DATEVDatenkategorie
            End Get
        End Property

        Public ReadOnly Property DATEVVersion As EnumDATEVVersion
            Get
                Return _DATEVVersion
            End Get
        End Property

        ''' <summary>
        ''' This field caches the header. If HeaderErzeugen returns Nothing, the cache stays empty
        ''' and the next read of Header calls it again.
        ''' </summary>
        Private _Header As DATEVHeader = Nothing
        Public ReadOnly Property Header As DATEVHeader
            Get
                If IsNothing(_Header) Then
                    _Header = HeaderErzeugen()
                End If
                Return _Header
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Subclasses build and fill the header here. It runs on first access to Header, not during
        ''' construction.
        ''' </summary>
        Protected MustOverride Function HeaderErzeugen() As DATEVHeader

        Protected Overrides Function DateiTextErzeugen() As String
            Dim strReturnValue As String = ""
            ' Any exception is passed on to InDateiSchreiben, which shows it and writes no file,
            ' never a partial one.
            Try
                ' The header is generated and serialized before the base text, and vbNewLine
                ' separates the two.
                strReturnValue = Me.Header.ToString & vbNewLine & MyBase.DateiTextErzeugen()
            Catch ex As System.Exception
                Throw
            End Try
            Return strReturnValue
        End Function

        ''' <summary>
        ''' Typ is matched against fixed strings. An unknown type, or Nothing for any type except
        ''' "Text", yields an empty string.
        ''' </summary>
        Protected Overrides Function FeldTextErzeugen(pFieldDef As IFeldbeschreibung, pFeldWert As Object) As String
            Dim strReturnValue As String = ""
            Select Case pFieldDef.Typ
                Case "Datum"
                    Dim strResult As String = ""
                    If Not IsNothing(pFeldWert) Then
                        ' CDate throws on a value that cannot be converted, and the exception
                        ' propagates to the caller.
                        Dim datDate As Date = CDate(pFeldWert)
                        strResult = datDate.ToString(DatumsFormat)
                        If pFieldDef.MaxLaenge > 0 Then
                            ' A MaxLaenge of zero or less means no truncation.
                            strResult = Left(strResult, pFieldDef.MaxLaenge)
                        End If
                    End If
                    strReturnValue = strResult

                Case "Konto"
                    Dim strResult As String = ""
                    If Not IsNothing(pFeldWert) Then
                        strResult = CStr(pFeldWert)
                    End If
                    strReturnValue = strResult

                Case "Text"
                    Dim strResult As String = ""
                    If Not IsNothing(pFeldWert) Then
                        strResult = CStr(pFeldWert)
                        ' CRLF is first collapsed to CR and LF is turned into CR, so each line
                        ' break becomes exactly one space and never two.
                        strResult = strResult.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Replace(vbCr, Chr(32))
                        strResult = strResult.Replace(Me.Trennzeichen, Chr(32))
                        If pFieldDef.MaxLaenge > 0 Then
                            strResult = Left(strResult, pFieldDef.MaxLaenge)
                        End If
                    End If
                    ' Even a missing value is written as "". Inner double quotes become single
                    ' quotes, which does not change the length that was already truncated.
                    strReturnValue = """" & strResult.Replace("""", "'") & """"

                Case "Zahl"
                    Dim strResult As String = ""
                    If Not IsNothing(pFeldWert) Then
                        Dim dblValue As Double = CDbl(pFeldWert)
                        Dim strValueFormatCode As String = "N" & pFieldDef.NKS.ToString
                        Dim objCultureInfo As System.Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                        ' With de-DE, the format code N2 turns 1234.5 into "1.234,50": "." groups
                        ' the thousands and "," marks the decimals.
                        strResult = dblValue.ToString(strValueFormatCode, objCultureInfo)
                        ' vbNullChar is a temporary placeholder so that "." and "," can be swapped
                        ' without one replacement overwriting the other. With DezimalPunkt "." and
                        ' TausenderPunkt ",", "1.234,50" becomes "1,234.50".
                        strResult = strResult.Replace(".", vbNullChar).Replace(",", Me.DezimalPunkt).Replace(vbNullChar, Me.TausenderPunkt)
                    End If
                    strReturnValue = strResult

                Case "Betrag"
                    Dim strResult As String = ""
                    If Not IsNothing(pFeldWert) Then
                        Dim dblValue As Double = CDbl(pFeldWert)
                        Dim strValueFormatCode As String = "N" & pFieldDef.NKS.ToString
                        Dim objCultureInfo As System.Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                        strResult = dblValue.ToString(strValueFormatCode, objCultureInfo)
                        ' Amounts drop grouping entirely. For example, -1234.5 with NKS 2 gives
                        ' "-1.234,50", which becomes "-1234,50" before the decimal comma is
                        ' swapped for DezimalPunkt.
                        strResult = strResult.Replace(".", "").Replace(",", Me.DezimalPunkt)
                    End If
                    strReturnValue = strResult

            End Select
            Return strReturnValue
        End Function

#End Region 'Methods

    End Class

End Namespace
