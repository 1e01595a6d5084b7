' Holds the header fields as strings and serializes them into one semicolon-separated header line.
' Two shared functions map an EnumDATEVVersion value, and for the format version also an
' EnumDATEVDatenkategorie value, to the code strings a caller can store in Formatversion and
' Versionsnummer. Every property starts as an empty string, so any field that is left unset yields
' an empty column. The DATEVHeader that DATEVTabelleBase writes comes from its subclasses'
' HeaderErzeugen overrides.
Namespace Classes

    Public Class DATEVHeader

#Region "Properties"

        ''' <summary>
        ''' Each field defaults to "" so that an unset field gives an empty column, or "" inside
        ''' quotes, and the number of fields in the line stays the same.
        ''' </summary>
        Public Property Anwendungsinformation As String = ""
        Public Property Berater As String = ""
        Public Property Bezeichnung As String = ""
        Public Property Branchenloesung_Id As String = ""
        Public Property Buchungstyp As String = ""
        Public Property Datenkategorie As String = ""
        Public Property DATEVFormat_KZ As String = ""
        Public Property Datum_bis As String = ""
        Public Property Datum_von As String = ""
        Public Property Derivatskennzeichen As String = ""
        Public Property Diktatkuerzel As String = ""
        Public Property Erzeugt_am As String = ""
        Public Property Exportiert_von As String = ""
        Public Property Festschreibung As String = ""
        Public Property Formatname As String = ""
        Public Property Formatversion As String = ""
        Public Property Herkunft As String = ""
        Public Property Importiert As String = ""
        Public Property Importiert_von As String = ""
        Public Property Mandant As String = ""
        Public Property Rechnungslegungszweck As String = ""
        ''' <summary>
        ''' The reserviert fields only hold fixed positions in the line; reserviert5 is written
        ''' inside quotes, while reserviert1 to reserviert4 are written bare.
        ''' </summary>
        Public Property reserviert1 As String = ""
        Public Property reserviert2 As String = ""
        Public Property reserviert3 As String = ""
        Public Property reserviert4 As String = ""
        Public Property reserviert5 As String = ""
        Public Property Sachkontennummernlaenge As String = ""
        Public Property SKR As String = ""
        Public Property Versionsnummer As String = ""
        Public Property WJ_Beginn As String = ""
        Public Property WKZ As String = ""

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' This uses nested Select Case with no Case Else, so any combination not listed returns
        ''' String.Empty instead of throwing. For example, DATEV_2018 with DebitorenKreditoren gives
        ''' "5". Zahlungsbedingungen gives "2" under both versions.
        ''' </summary>
        Public Shared Function GetFormatVersion(penuDATEVVersion As EnumDATEVVersion, penuDATEVDatenkategorie As EnumDATEVDatenkategorie) As String

            Dim strReturnValue As String = String.Empty

            Select Case penuDATEVVersion
                Case EnumDATEVVersion.DATEV_2018
                    Select Case penuDATEVDatenkategorie
                        Case EnumDATEVDatenkategorie.Buchungsstapel
                            strReturnValue = "9"
                        Case EnumDATEVDatenkategorie.DebitorenKreditoren
                            strReturnValue = "5"
                        Case EnumDATEVDatenkategorie.Zahlungsbedingungen
                            strReturnValue = "2"
                    End Select
                Case EnumDATEVVersion.DATEV_2015
                    Select Case penuDATEVDatenkategorie
                        Case EnumDATEVDatenkategorie.Buchungsstapel
                            strReturnValue = "7"
                        Case EnumDATEVDatenkategorie.DebitorenKreditoren
                            strReturnValue = "4"
                        Case EnumDATEVDatenkategorie.Zahlungsbedingungen
                            strReturnValue = "2"
                    End Select
            End Select

            Return strReturnValue

        End Function

        ''' <summary>
        ''' An unknown version falls to Case Else and returns String.Empty, so the caller gets an
        ''' empty Versionsnummer rather than an error.
        ''' </summary>
        Public Shared Function GetHeaderVersionsummer(penuDATEVVersion As EnumDATEVVersion) As String
            Dim strReturnValue As String

            Select Case penuDATEVVersion
                Case EnumDATEVVersion.DATEV_2015
                    strReturnValue = "510"
                Case EnumDATEVVersion.DATEV_2018
                    strReturnValue = "700"
                Case Else
                    strReturnValue = String.Empty
            End Select

            Return strReturnValue
        End Function

        ''' <summary>
        ''' This writes 31 fields in a fixed order. Text-like fields are wrapped in double quotes
        ''' and the others are written bare. No escaping is done, so the column layout depends on
        ''' the values holding no semicolons or double quotes. For example, if only Versionsnummer =
        ''' "700" is set, the line begins "";700;;"";.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim strReturnValue As String = ""

            strReturnValue &= """" & Me.DATEVFormat_KZ & """" & ";"
            strReturnValue &= Me.Versionsnummer & ";"
            strReturnValue &= Me.Datenkategorie & ";"
            strReturnValue &= """" & Me.Formatname & """" & ";"
            strReturnValue &= Me.Formatversion & ";"
            strReturnValue &= Me.Erzeugt_am & ";"
            strReturnValue &= Me.Importiert & ";"
            strReturnValue &= """" & Me.Herkunft & """" & ";"
            strReturnValue &= """" & Me.Exportiert_von & """" & ";"
            strReturnValue &= """" & Me.Importiert_von & """" & ";"
            strReturnValue &= Me.Berater & ";"
            strReturnValue &= Me.Mandant & ";"
            strReturnValue &= Me.WJ_Beginn & ";"
            strReturnValue &= Me.Sachkontennummernlaenge & ";"
            strReturnValue &= Me.Datum_von & ";"
            strReturnValue &= Me.Datum_bis & ";"
            strReturnValue &= """" & Me.Bezeichnung & """" & ";"
            strReturnValue &= """" & Me.Diktatkuerzel & """" & ";"
            strReturnValue &= Me.Buchungstyp & ";"
            strReturnValue &= Me.Rechnungslegungszweck & ";"
            strReturnValue &= Me.Festschreibung & ";"
            strReturnValue &= """" & Me.WKZ & """" & ";"
            strReturnValue &= Me.reserviert1 & ";"
            strReturnValue &= """" & Me.Derivatskennzeichen & """" & ";"
            strReturnValue &= Me.reserviert2 & ";"
            strReturnValue &= Me.reserviert3 & ";"
            strReturnValue &= """" & Me.SKR & """" & ";"
            strReturnValue &= Me.Branchenloesung_Id & ";"
            strReturnValue &= Me.reserviert4 & ";"
            strReturnValue &= """" & Me.reserviert5 & """" & ";"
            ' The last field gets no trailing separator, so the 31 fields are joined by 30
            ' semicolons.
            strReturnValue &= """" & Me.Anwendungsinformation & """"

            Return strReturnValue
        End Function

#End Region 'Methods

    End Class

End Namespace
