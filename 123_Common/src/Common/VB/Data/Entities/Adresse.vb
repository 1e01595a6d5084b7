' Represents one address record whose text setters turn Nothing into an empty string, cut input to
' a fixed maximum length, and raise OnPropertyChanged from PropertyChangedBase only when the
' stored value really changes. Several read-only properties are computed on each read from the
' stored fields: AdressKuerzel, PLZ, StraßeOderPostfach, Anschrift, BriefAnredezeile and
' Name1VornameVorNachname. Every setter whose field feeds one of them therefore also raises that
' derived property's name. Anschrift goes through GetAnschrift into the shared GetAnschriftIntern,
' and BriefAnredezeile goes into GetBriefAnredezeile; both are pure string builders that keep no
' state. GetAdressgruppe and GetAdressKuerzel translate between the one-letter codes in the KZL
' constants and EnumAdressgruppe.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class Adresse
    Inherits PropertyChangedBase

#Region "Statics"

    ''' <summary>
    ''' Maps a one-letter code to its group, comparing after ToUpper so that "k" and "K" both give
    ''' Kunde. Any code not among the five KZL group constants falls to Manuell, including "", "M"
    ''' and longer text such as "KU". The argument must not be Nothing, because ToUpper is called on
    ''' it directly.
    ''' </summary>
    Public Shared Function GetAdressgruppe(pstrAdressKuerzel As String) As EnumAdressgruppe

        Dim penuAdressgruppe As EnumAdressgruppe = EnumAdressgruppe.Manuell

        Select Case pstrAdressKuerzel.ToUpper
            Case Adresse.KZLKUNDE
                penuAdressgruppe = EnumAdressgruppe.Kunde

            Case Adresse.KZLINTER
                penuAdressgruppe = EnumAdressgruppe.Interessent

            Case Adresse.KZLLIEFE
                penuAdressgruppe = EnumAdressgruppe.Lieferant

            Case Adresse.KZLARCHI
                penuAdressgruppe = EnumAdressgruppe.Architekt

            Case Adresse.KZLSONST
                penuAdressgruppe = EnumAdressgruppe.Sonstige

            Case Else
                penuAdressgruppe = EnumAdressgruppe.Manuell
        End Select

        Return penuAdressgruppe

    End Function

    ''' <summary>
    ''' Inverse of GetAdressgruppe: each of the five named groups returns its constant, and Manuell
    ''' or any other enum value returns KZLMANUE ("M"). For Manuell and those five groups,
    ''' GetAdressgruppe(GetAdressKuerzel(g)) gives g back.
    ''' </summary>
    Public Shared Function GetAdressKuerzel(penuAdressgruppe As EnumAdressgruppe) As String

        Dim strKZL As String = Adresse.KZLMANUE

        Select Case penuAdressgruppe
            Case EnumAdressgruppe.Kunde
                strKZL = Adresse.KZLKUNDE

            Case EnumAdressgruppe.Interessent
                strKZL = Adresse.KZLINTER

            Case EnumAdressgruppe.Lieferant
                strKZL = Adresse.KZLLIEFE

            Case EnumAdressgruppe.Architekt
                strKZL = Adresse.KZLARCHI

            Case EnumAdressgruppe.Sonstige
                strKZL = Adresse.KZLSONST

            Case Else
                strKZL = Adresse.KZLMANUE
        End Select

        Return strKZL

    End Function

    ''' <summary>
    ''' Builds the multi-line postal address from raw parts, one vbNewLine-separated line each:
    ''' optional salutation, up to four name lines, a post box or street line, then the city line.
    ''' Empty parts produce no line, so the result has no blank lines in between. pintMaxNameLines
    ''' caps only the name lines; 0 means no cap, and a negative value lets no name line through
    ''' because the counter can never fall below it.
    ''' </summary>
    Private Shared Function GetAnschriftIntern(pstrAdressAnrede As String, pstrName1 As String, pstrName2 As String, pstrName3 As String, pstrName4 As String, pstrPostfach As String, pstrStraße As String, pstrNKZ As String, pstrPLZ1 As String, pstrPLZ2 As String, pstrOrt As String, pintMaxNameLines As Integer) As String

        Dim strResult As String = ""
        Dim strNamen As String = ""
        ' The salutation line is written ahead of the names and is not counted against
        ' pintMaxNameLines.
        If Not String.IsNullOrEmpty(pstrAdressAnrede) Then strNamen &= pstrAdressAnrede & vbNewLine

        ' Namensteile der Anschrift
        Dim intNameLines As Integer = 0
        ' A name line is written only if it is non-empty and the cap is not yet reached, so
        ' skipped empty names do not use up the cap. Example with cap 2, Name1 "A", Name2 "",
        ' Name3 "B", Name4 "C": A and B are written, and C is dropped.
        If Not String.IsNullOrEmpty(pstrName1) And (pintMaxNameLines = 0 Or intNameLines < pintMaxNameLines) Then
            strNamen &= pstrName1 & vbNewLine : intNameLines += 1
        End If
        If Not String.IsNullOrEmpty(pstrName2) And (pintMaxNameLines = 0 Or intNameLines < pintMaxNameLines) Then
            strNamen &= pstrName2 & vbNewLine : intNameLines += 1
        End If
        If Not String.IsNullOrEmpty(pstrName3) And (pintMaxNameLines = 0 Or intNameLines < pintMaxNameLines) Then
            strNamen &= pstrName3 & vbNewLine : intNameLines += 1
        End If
        If Not String.IsNullOrEmpty(pstrName4) And (pintMaxNameLines = 0 Or intNameLines < pintMaxNameLines) Then
            strNamen &= pstrName4 & vbNewLine : intNameLines += 1
        End If

        ' Straßenzeile oder Postfachzeile der Anschrift
        If Not String.IsNullOrEmpty(pstrPostfach) Then
            ' A post box takes priority here: when Postfach is set, the street is left out
            ' entirely, e.g. Postfach "1234" gives the line "Postfach 1234".
            strNamen &= "Postfach " & pstrPostfach & vbNewLine
        ElseIf Not String.IsNullOrEmpty(pstrStraße) Then
            strNamen &= pstrStraße & vbNewLine
        End If

        ' Ort und Postleitzahlen 
        Dim strStadt As String = ""
        ' The country code is joined to the postcode by a hyphen.
        If Not String.IsNullOrEmpty(pstrNKZ) Then strStadt = strStadt & pstrNKZ & "-"
        ' PLZ2 goes with a post box when it is set and PLZ1 otherwise. NKZ "D", PLZ1 "12345" and
        ' Ort "Beispielstadt" give "D-12345 Beispielstadt".
        If Not String.IsNullOrEmpty(pstrPostfach) And Not String.IsNullOrEmpty(pstrPLZ2) Then
            strStadt = strStadt & pstrPLZ2 & " "
        Else
            strStadt = strStadt & pstrPLZ1 & " "
        End If
        If Not String.IsNullOrEmpty(pstrOrt) Then strStadt &= pstrOrt
        ' strStadt always holds at least the space added after the postcode, so this line is
        ' appended even when all city parts are empty. Trim then leaves an empty line whose break
        ' the final TrimEnd removes.
        If Not String.IsNullOrEmpty(strStadt) Then
            strNamen &= strStadt.Trim() & vbNewLine
        End If

        ' TrimEnd treats vbNewLine as a set of characters, so any run of trailing CR and LF is
        ' stripped and no break follows the last line; with every part empty the result is "".
        ' Example: salutation "Frau", name "Anna Beispiel", street "Hauptstr. 1", NKZ "D", PLZ1
        ' "12345", Ort "Beispielstadt" yields four lines ending in "D-12345 Beispielstadt".
        strResult = strNamen.TrimEnd(vbNewLine.ToArray())

        Return strResult

    End Function

    ''' <summary>
    ''' Builds the letter salutation line. Select Case True takes the first matching case, so a
    ''' non-empty BriefAnsprech always wins, and AdressAnrede and Name1 are used only when it is
    ''' empty. Generated greetings end in ", ", while free-text BriefAnsprech is returned exactly as
    ''' given.
    ''' </summary>
    Private Shared Function GetBriefAnredezeile(
            pstrBriefAnsprech As String,
            pstrAdressAnrede As String,
            pstrName1 As String) As String

        Dim strResult As String = ""
        Dim strBriefAnredezeile As String = ""

        Select Case True

            ' A leading "Herr" or "Hr." is replaced by the fixed "Herr" of the greeting. Mid$
            ' starts after the prefix and its space: position 6 for "Herr " and 5 for "Hr. ".
            ' Example: "Hr. Dr. Beispiel" becomes "Sehr geehrter Herr Dr. Beispiel, ".
            Case Left$(pstrBriefAnsprech, 4) = "Herr" Or
                 Left$(pstrBriefAnsprech, 3) = "Hr."

                strBriefAnredezeile = "Sehr geehrter Herr " & Mid$(pstrBriefAnsprech, If(Left$(pstrBriefAnsprech, 3) = "Hr.", 5, 6)) & ", "

            ' Female, couple and family forms keep the whole BriefAnsprech text after "Sehr
            ' geehrte ", e.g. "Frau Beispiel" gives "Sehr geehrte Frau Beispiel, ".
            Case Left$(pstrBriefAnsprech, 4) = "Frau" Or
                     Left$(pstrBriefAnsprech, 3) = "Fr."

                strBriefAnredezeile = "Sehr geehrte " & pstrBriefAnsprech & ", "

            Case Left$(pstrBriefAnsprech, 8) = "Eheleute"

                strBriefAnredezeile = "Sehr geehrte " & pstrBriefAnsprech & ", "

            Case Left$(pstrBriefAnsprech, 7) = "Familie"

                strBriefAnredezeile = "Sehr geehrte " & pstrBriefAnsprech & ", "

            ' Any other non-empty text is taken verbatim, with no "Sehr geehrte" in front and no
            ' trailing comma.
            Case Len(pstrBriefAnsprech) > 0
                strBriefAnredezeile = pstrBriefAnsprech

            Case Else
                ' Fallback from the address fields: Name1 is cut before its first comma, so a
                ' stored "Beispiel, Anna" yields "Beispiel". The parameters are passed ByVal, so
                ' reassigning them here does not touch the caller's values.
                If InStr(pstrName1, ",") > 0 Then pstrName1 = Left$(pstrName1, InStr(pstrName1, ",") - 1)
                ' AdressAnrede is trimmed and then compared as a whole word; "Hr." and "Fr." give
                ' the same greeting as "Herr" and "Frau".
                pstrAdressAnrede = Trim$(pstrAdressAnrede)
                Select Case True
                    Case pstrAdressAnrede = "Herr" Or pstrAdressAnrede = "Hr."
                        strBriefAnredezeile = "Sehr geehrter Herr " & pstrName1 & ", "

                    Case pstrAdressAnrede = "Frau" Or pstrAdressAnrede = "Fr."
                        strBriefAnredezeile = "Sehr geehrte Frau " & pstrName1 & ", "

                    ' Eheleute and Familie keep the word itself in the greeting, e.g. "Sehr
                    ' geehrte Familie Beispiel, ".
                    Case pstrAdressAnrede = "Eheleute" Or pstrAdressAnrede = "Familie"
                        strBriefAnredezeile = "Sehr geehrte " & pstrAdressAnrede & " " & pstrName1 & ", "

                    Case Else
                        ' An empty or unrecognised AdressAnrede gives this neutral greeting,
                        ' whatever Name1 holds.
                        strBriefAnredezeile = "Sehr geehrte Damen und Herren, "

                End Select

        End Select

        strResult = strBriefAnredezeile

        Return strResult

    End Function

#End Region

#Region "Felder"

    ''' <summary>
    ''' One-letter codes for the address groups. GetAdressgruppe compares them against upper-cased
    ''' input, so they must stay upper-case to be matched.
    ''' </summary>
    Public Const KZLKUNDE As String = "K"
    Public Const KZLINTER As String = "I"
    Public Const KZLLIEFE As String = "L"
    Public Const KZLARCHI As String = "A"
    Public Const KZLSONST As String = "S"
    Public Const KZLMANUE As String = "M"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Names passed to OnPropertyChanged. Each value equals the name of the property it announces,
    ''' including the derived ones such as Anschrift, PLZ and BriefAnredezeile.
    ''' </summary>
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const AdressgruppePropertyName As String = "Adressgruppe"
    Public Const AdressKuerzelPropertyName As String = "AdressKuerzel"
    Public Const KundenNrPropertyName As String = "KundenNr"
    Public Const NKZPropertyName As String = "NKZ"
    Public Const PLZPropertyName As String = "PLZ"
    Public Const PLZ1PropertyName As String = "PLZ1"
    Public Const PLZ2PropertyName As String = "PLZ2"
    ''' <summary>
    ''' Truncation length used by the Postfach setter.
    ''' </summary>
    Public Const PostfachMaxLen As Integer = 10
    Public Const PostfachPropertyName As String = "Postfach"
    Public Const StraßeOderPostfachPropertyName As String = "StraßeOderPostfach"
    Public Const DatanormKZPropertyName As String = "DatanormKZ"
    Public Const BranchePropertyName As String = "Branche"
    Public Const EigenKundenNrPropertyName As String = "EigenKundenNr"
    Public Const SAPKundenNrPropertyName As String = "SAPKundenNr"
    Public Const UStIDPropertyName As String = "UStID"
    Public Const Name1PropertyName As String = "Name1"
    Public Const Name1VornameVorNachnamePropertyName As String = "Name1VornameVorNachname"
    Public Const Name2PropertyName As String = "Name2"
    Public Const Name3PropertyName As String = "Name3"
    Public Const Name4PropertyName As String = "Name4"
    Public Const StraßePropertyName As String = "Straße"
    Public Const StadtteilPropertyName As String = "Stadtteil"
    Public Const OrtPropertyName As String = "Ort"
    Public Const AdressAnredePropertyName As String = "AdressAnrede"
    Public Const BriefAnredezeilePropertyName As String = "BriefAnredezeile"
    Public Const BriefAnsprechPropertyName As String = "BriefAnsprech"
    Public Const AnschriftPropertyName As String = "Anschrift"
    Public Const Telefon1PropertyName As String = "Telefon1"
    Public Const Telefon2PropertyName As String = "Telefon2"
    Public Const TelefaxPropertyName As String = "Telefax"
    Public Const Mobil1PropertyName As String = "Mobil1"
    Public Const Mobil2PropertyName As String = "Mobil2"
    Public Const eMailPropertyName As String = "eMail"
    Public Const HomepagePropertyName As String = "Homepage"
    Public Const NotizenPropertyName As String = "Notizen"
    Public Const AnzahlBaustellenPropertyName As String = "AnzahlBaustellen"
    Public Const AngelegtWannPropertyName As String = "AngelegtWann"
    Public Const AngelegtWerPropertyName As String = "AngelegtWer"
    Public Const GeändertWannPropertyName As String = "GeändertWann"
    Public Const GeändertWerPropertyName As String = "GeändertWer"


#End Region

#Region "Public-Properties"

#Region "Aus Tabelle tblAdresse"
    ''' <summary>
    ''' Maximum text lengths. Each setter cuts its input to the matching value with Left$ instead of
    ''' rejecting it, e.g. a 9-character KundenNr keeps only its first 7 characters.
    ''' </summary>
    Public Const Name1MaxLen As Integer = 40
    Public Const Name2MaxLen As Integer = 40
    Public Const Name3MaxLen As Integer = 40
    Public Const Name4MaxLen As Integer = 40
    Public Const StraßeMaxLen As Integer = 40
    Public Const PLZ1MaxLen As Integer = 5
    Public Const PLZ2MaxLen As Integer = 5
    Public Const OrtMaxLen As Integer = 40
    Public Const StadtteilMaxLen As Integer = 40
    Public Const NKZMaxLen As Integer = 3
    Public Const Telefon1MaxLen As Integer = 20
    Public Const Telefon2MaxLen As Integer = 20
    Public Const TelefaxMaxLen As Integer = 20
    Public Const UStIDMaxLen As Integer = 20
    Public Const Mobil1MaxLen As Integer = 20
    Public Const Mobil2MaxLen As Integer = 20
    Public Const eMailMaxLen As Integer = 100
    Public Const HomepageMaxLen As Integer = 100
    Public Const BrancheMaxLen As Integer = 20
    Public Const BriefAnsprechMaxLen As Integer = 50
    Public Const KundenNrMaxLen As Integer = 7
    Public Const EigenKundenNrMaxLen As Integer = 10
    Public Const SAPKundenNrMaxLen As Integer = 15
    Public Const AdressAnredeMaxLen As Integer = 25
    Public Const DatanormKZMaxLen As Integer = 5
    Public Const AngelegtWannMaxLen As Integer = 10
    Public Const AngelegtWerMaxLen As Integer = 50
    Public Const GeändertWannMaxLen As Integer = 10
    Public Const GeändertWerMaxLen As Integer = 50
#End Region

    ''' <summary>
    ''' Accepts any integer without a range check; the change is announced only when the value
    ''' differs.
    ''' </summary>
    Dim _RecordNr As Integer = 0
    ''' <summary>
    ''' liefert die lfd. DB-Rec-Nr. der Adresse <br/>
    ''' </summary>
    Public Property RecordNr() As Integer
        Get
            Return _RecordNr
        End Get
        Set(value As Integer)
            If value <> _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has no initializer, so a new instance starts at the enum's default (zero) value until
    ''' Adressgruppe is set.
    ''' </summary>
    Dim _Adressgruppe As EnumAdressgruppe
    ''' <summary>
    ''' liefert Adressgruppe der Adresse <br/>
    ''' </summary>
    Public Property Adressgruppe() As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
        Set(value As EnumAdressgruppe)
            If value <> _Adressgruppe Then
                _Adressgruppe = value
                ' AdressKuerzel is computed from this field, so its change is announced too.
                OnPropertyChanged(AdressgruppePropertyName)
                OnPropertyChanged(AdressKuerzelPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Liefert den entsprechenden AdressKuerzel <br/>
    ''' </summary>
    Public ReadOnly Property AdressKuerzel As String
        Get
            ' Computed on every read through GetAdressKuerzel; it has no backing field and no
            ' setter.
            Return GetAdressKuerzel(Adressgruppe)
        End Get
    End Property

    Dim _KundenNr As String = ""
    ''' <summary>
    ''' liefert die Nr. des Kunden <br/>
    ''' </summary>
    Public Property KundenNr() As String
        Get
            Return _KundenNr
        End Get
        Set(value As String)
            ' Concatenating "" turns Nothing into an empty string before Left$ cuts the text to
            ' KundenNrMaxLen, e.g. "123456789" is stored as "1234567". String.Equals compares
            ' ordinally, so a change in case alone still counts as a change.
            Dim newVal As String = Left$(value & "", KundenNrMaxLen)
            If Not String.Equals(newVal, _KundenNr) Then
                _KundenNr = newVal
                OnPropertyChanged(KundenNrPropertyName)
            End If
        End Set
    End Property

    Dim _NKZ As String = ""
    ''' <summary>
    ''' liefert das Länderkennzeichen der Adresse <br/>
    ''' </summary>
    Public Property NKZ() As String
        Get
            Return _NKZ
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", NKZMaxLen)
            If Not String.Equals(newVal, _NKZ) Then
                _NKZ = newVal
                OnPropertyChanged(NKZPropertyName)
                ' NKZ is part of the city line, so Anschrift is announced again.
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _PLZ1 As String = ""
    ''' <summary>
    ''' liefert die PLZ1 der Adresse <br/>
    ''' </summary>
    Public Property PLZ1() As String
        Get
            Return _PLZ1
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", PLZ1MaxLen)
            If Not String.Equals(newVal, _PLZ1) Then
                _PLZ1 = newVal
                OnPropertyChanged(PLZ1PropertyName)
                ' PLZ picks between PLZ1 and PLZ2, and Anschrift shows one of them, so both
                ' derived names are raised.
                OnPropertyChanged(PLZPropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _PLZ2 As String = ""
    ''' <summary>
    ''' liefert die PLZ2 der Adresse <br/>
    ''' </summary>
    Public Property PLZ2() As String
        Get
            Return _PLZ2
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", PLZ2MaxLen)
            If Not String.Equals(newVal, _PLZ2) Then
                _PLZ2 = newVal
                OnPropertyChanged(PLZ2PropertyName)
                ' Same pair of derived names as for PLZ1, since PLZ2 feeds both.
                OnPropertyChanged(PLZPropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _Postfach As String = ""
    ''' <summary>
    ''' liefert die Postfachangabe der Anschriftdaten <br/>
    ''' </summary>
    Public Property Postfach() As String
        Get
            Return _Postfach
        End Get
        Set(value As String)
            ' Post box numbers longer than PostfachMaxLen (10) are cut. The post box decides
            ' StraßeOderPostfach, PLZ and the street line of Anschrift, so all three are
            ' announced.
            Dim newVal As String = Left$(value & "", PostfachMaxLen)
            If Not String.Equals(newVal, _Postfach) Then
                _Postfach = newVal
                OnPropertyChanged(PostfachPropertyName)
                OnPropertyChanged(StraßeOderPostfachPropertyName)
                OnPropertyChanged(PLZPropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _Straße As String = ""
    ''' <summary>
    ''' liefert die Straße der Adresse <br/>
    ''' </summary>
    Public Property Straße() As String
        Get
            Return _Straße
        End Get
        Set(value As String)
            ' Straße feeds the same three derived properties as Postfach, since a non-empty street
            ' switches PLZ and StraßeOderPostfach back to the street form.
            Dim newVal As String = Left$(value & "", StraßeMaxLen)
            If Not String.Equals(newVal, _Straße) Then
                _Straße = newVal
                OnPropertyChanged(StraßePropertyName)
                OnPropertyChanged(StraßeOderPostfachPropertyName)
                OnPropertyChanged(PLZPropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' liefert die Anschrift der Adresse <br/>
    ''' </summary>
    Public ReadOnly Property Anschrift() As String
        Get
            ' Always includes the salutation line and all name lines; GetAnschrift offers the
            ' other combinations.
            Return GetAnschrift(True, 0)
        End Get
    End Property

    ''' <summary>
    ''' liefert die PLZ [1/2] der Adresse <br/>
    ''' </summary>
    Public ReadOnly Property PLZ() As String
        Get
            ' PLZ2 is returned only when there is no street, a post box is set and PLZ2 is filled;
            ' otherwise PLZ1 is returned. Example: Straße "", Postfach "1234" and PLZ2 "54321"
            ' give "54321", but with any non-empty street the result is PLZ1.
            Return If(String.IsNullOrEmpty(Straße) And Not String.IsNullOrEmpty(Postfach) And Not String.IsNullOrEmpty(PLZ2),
                      PLZ2,
                      PLZ1)
        End Get
    End Property

    ''' <summary>
    ''' liefert die Straße/Postfach der Adresse <br/>
    ''' </summary>
    Public ReadOnly Property StraßeOderPostfach() As String
        Get
            ' A non-empty street always wins. Only without a street does a set post box produce
            ' "Postfach " plus its number, e.g. "Postfach 1234". With both empty, the result is
            ' the empty Straße.
            Return If(String.IsNullOrEmpty(Straße) And Not String.IsNullOrEmpty(Postfach),
                      "Postfach " & Postfach,
                      Straße)
        End Get
    End Property

    Dim _Ort As String = ""
    ''' <summary>
    ''' liefert den Ort der Adresse <br/>
    ''' </summary>
    Public Property Ort() As String
        Get
            Return _Ort
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", OrtMaxLen)
            If Not String.Equals(newVal, _Ort) Then
                _Ort = newVal
                OnPropertyChanged(OrtPropertyName)
                ' Ort is the last part of the city line in Anschrift.
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _Stadtteil As String = ""
    ''' <summary>
    ''' liefert den Stadtteil der Adresse <br/>
    ''' </summary>
    Public Property Stadtteil() As String
        Get
            Return _Stadtteil
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", StadtteilMaxLen)
            If Not String.Equals(newVal, _Stadtteil) Then
                _Stadtteil = newVal
                ' Stadtteil is not used by Anschrift, so only its own name is raised.
                OnPropertyChanged(StadtteilPropertyName)
            End If
        End Set
    End Property

    Dim _Telefon1 As String = ""
    ''' <summary>
    ''' liefert Telefon1 der Adresse <br/>
    ''' </summary>
    Public Property Telefon1() As String
        Get
            Return _Telefon1
        End Get
        Set(value As String)
            ' The phone, fax, mobile, e-mail and homepage setters all follow this pattern: Nothing
            ' becomes "", the text is cut to its limit, and only the property's own name is
            ' raised, because no derived property reads them.
            Dim newVal As String = Left$(value & "", Telefon1MaxLen)
            If Not String.Equals(newVal, _Telefon1) Then
                _Telefon1 = newVal
                OnPropertyChanged(Telefon1PropertyName)
            End If
        End Set
    End Property

    Dim _Telefon2 As String = ""
    ''' <summary>
    ''' liefert Telefon2 der Adresse <br/>
    ''' </summary>
    Public Property Telefon2() As String
        Get
            Return _Telefon2
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", Telefon2MaxLen)
            If Not String.Equals(newVal, _Telefon2) Then
                _Telefon2 = newVal
                OnPropertyChanged(Telefon2PropertyName)
            End If
        End Set
    End Property

    Dim _Telefax As String = ""
    ''' <summary>
    ''' liefert Telefax der Adresse <br/>
    ''' </summary>
    Public Property Telefax() As String
        Get
            Return _Telefax
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", TelefaxMaxLen)
            If Not String.Equals(newVal, _Telefax) Then
                _Telefax = newVal
                OnPropertyChanged(TelefaxPropertyName)
            End If
        End Set
    End Property

    Dim _Mobil1 As String = ""
    ''' <summary>
    ''' liefert Mobil1 der Adresse <br/>
    ''' </summary>
    Public Property Mobil1() As String
        Get
            Return _Mobil1
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", Mobil1MaxLen)
            If Not String.Equals(newVal, _Mobil1) Then
                _Mobil1 = newVal
                OnPropertyChanged(Mobil1PropertyName)
            End If
        End Set
    End Property

    Dim _Mobil2 As String = ""
    ''' <summary>
    ''' liefert Mobil2 der Adresse <br/>
    ''' </summary>
    Public Property Mobil2() As String
        Get
            Return _Mobil2
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", Mobil2MaxLen)
            If Not String.Equals(newVal, _Mobil2) Then
                _Mobil2 = newVal
                OnPropertyChanged(Mobil2PropertyName)
            End If
        End Set
    End Property

    Dim _eMail As String = ""
    ''' <summary>
    ''' liefert E-Mail der Adresse <br/>
    ''' </summary>
    Public Property eMail() As String
        Get
            Return _eMail
        End Get
        Set(value As String)
            ' E-mail text longer than 100 characters is cut, not rejected, and its format is not
            ' checked.
            Dim newVal As String = Left$(value & "", eMailMaxLen)
            If Not String.Equals(newVal, _eMail) Then
                _eMail = newVal
                OnPropertyChanged(eMailPropertyName)
            End If
        End Set
    End Property

    Dim _Homepage As String = ""
    ''' <summary>
    ''' liefert Homepage der Adresse <br/>
    ''' </summary>
    Public Property Homepage() As String
        Get
            Return _Homepage
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", HomepageMaxLen)
            If Not String.Equals(newVal, _Homepage) Then
                _Homepage = newVal
                OnPropertyChanged(HomepagePropertyName)
            End If
        End Set
    End Property

#Region "zu (Kunden-)Adressen"

    Dim _Name1 As String = ""
    ''' <summary>
    ''' liefert den Nachnamen bzw. Firmennamen <br/>
    ''' </summary>
    Public Property Name1() As String
        Get
            Return _Name1
        End Get
        Set(value As String)
            ' Name1 feeds three derived properties: the reordered name, the fallback in the letter
            ' salutation and, through the reordered name, Anschrift.
            Dim newVal As String = Left$(value & "", Name1MaxLen)
            If Not String.Equals(newVal, _Name1) Then
                _Name1 = newVal
                OnPropertyChanged(Name1PropertyName)
                OnPropertyChanged(Name1VornameVorNachnamePropertyName)
                OnPropertyChanged(BriefAnredezeilePropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' liefert den Vornamen und Nachnamen <br/>
    ''' </summary>
    Public ReadOnly Property Name1VornameVorNachname() As String
        Get
            ' Appending "" guards against Nothing. The text is split at the first comma only, and
            ' the part before it moves to the end: "Beispiel, Anna" gives "Anna Beispiel", while
            ' "Beispiel GmbH" has no comma and is returned trimmed but otherwise unchanged.
            Dim s As String = Name1 & ""
            Dim p As Integer = InStr(s, ",")
            If p > 0 Then
                Dim nn As String = Trim$(Left$(s, p - 1))
                s = Trim$(Mid$(s, p + 1)) & " " & nn
            End If
            Return Trim$(s)
        End Get
    End Property

    Dim _Name2 As String = ""
    ''' <summary>
    ''' liefert den 1. Namenszusatz des Kunden <br/>
    ''' </summary>
    Public Property Name2() As String
        Get
            Return _Name2
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", Name2MaxLen)
            If Not String.Equals(newVal, _Name2) Then
                _Name2 = newVal
                OnPropertyChanged(Name2PropertyName)
                ' Name2 to Name4 appear only in Anschrift, so that is the one derived name raised.
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _Name3 As String = ""
    ''' <summary>
    ''' liefert den 2. Namenszusatz des Kunden <br/>
    ''' </summary>
    Public Property Name3() As String
        Get
            Return _Name3
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", Name3MaxLen)
            If Not String.Equals(newVal, _Name3) Then
                _Name3 = newVal
                OnPropertyChanged(Name3PropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _Name4 As String = ""
    ''' <summary>
    ''' liefert den 3. Namenszusatz des Kunden <br/>
    ''' </summary>
    Public Property Name4() As String
        Get
            Return _Name4
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", Name4MaxLen)
            If Not String.Equals(newVal, _Name4) Then
                _Name4 = newVal
                OnPropertyChanged(Name4PropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    Dim _AdressAnrede As String = ""
    ''' <summary>
    ''' liefert Herr, Frau, Familie, leer, ...<br/>
    ''' </summary>
    Public Property AdressAnrede() As String
        Get
            Return _AdressAnrede
        End Get
        Set(value As String)
            ' AdressAnrede is the salutation line of Anschrift and the fallback in
            ' BriefAnredezeile, so both are announced.
            Dim newVal As String = Left$(value & "", AdressAnredeMaxLen)
            If Not String.Equals(newVal, _AdressAnrede) Then
                _AdressAnrede = newVal
                OnPropertyChanged(AdressAnredePropertyName)
                OnPropertyChanged(BriefAnredezeilePropertyName)
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' liefert Brief-Anredezeile <br/>
    ''' </summary>
    Public ReadOnly Property BriefAnredezeile() As String
        Get
            ' Recomputed on every read from BriefAnsprech, AdressAnrede and Name1; the setters of
            ' those three raise BriefAnredezeile.
            Dim strResult As String = GetBriefAnredezeile(BriefAnsprech, AdressAnrede, Name1)

            Return strResult
        End Get
    End Property

    Dim _BriefAnsprech As String = ""
    ''' <summary>
    ''' liefert Brief-Anrede-Titel <br/>
    ''' </summary>
    Public Property BriefAnsprech() As String
        Get
            Return _BriefAnsprech
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", BriefAnsprechMaxLen)
            If Not String.Equals(newVal, _BriefAnsprech) Then
                _BriefAnsprech = newVal
                OnPropertyChanged(BriefAnsprechPropertyName)
                ' BriefAnsprech is not part of Anschrift, so only the salutation line is announced
                ' again.
                OnPropertyChanged(BriefAnredezeilePropertyName)
            End If
        End Set
    End Property

    Dim _UStID As String = ""
    ''' <summary>
    ''' liefert die USt-ID <br/>
    ''' </summary>
    Public Property UStID() As String
        Get
            Return _UStID
        End Get
        Set(value As String)
            ' UStID, DatanormKZ, Branche and the two further customer numbers feed no derived
            ' property and raise only their own names.
            Dim newVal As String = Left$(value & "", UStIDMaxLen)
            If Not String.Equals(newVal, _UStID) Then
                _UStID = newVal
                OnPropertyChanged(UStIDPropertyName)
            End If
        End Set
    End Property

    Dim _DatanormKZ As String = ""
    ''' <summary>
    ''' liefert den Datanorm-KZ der Adresse <br/>
    ''' </summary>
    Public Property DatanormKZ() As String
        Get
            Return _DatanormKZ
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", DatanormKZMaxLen)
            If Not String.Equals(newVal, _DatanormKZ) Then
                _DatanormKZ = newVal
                OnPropertyChanged(DatanormKZPropertyName)
            End If
        End Set
    End Property

    Dim _Branche As String = ""
    ''' <summary>
    ''' liefert die Branche der Adresse <br/>
    ''' </summary>
    Public Property Branche() As String
        Get
            Return _Branche
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", BrancheMaxLen)
            If Not String.Equals(newVal, _Branche) Then
                _Branche = newVal
                OnPropertyChanged(BranchePropertyName)
            End If
        End Set
    End Property

    Dim _EigenKundenNr As String = ""
    ''' <summary>
    ''' liefert die eigene Kundennummer der Adresse <br/>
    ''' </summary>
    Public Property EigenKundenNr() As String
        Get
            Return _EigenKundenNr
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", EigenKundenNrMaxLen)
            If Not String.Equals(newVal, _EigenKundenNr) Then
                _EigenKundenNr = newVal
                OnPropertyChanged(EigenKundenNrPropertyName)
            End If
        End Set
    End Property

    Dim _SAPKundenNr As String = ""
    ''' <summary>
    ''' liefert die SAP-Kundennummer des Kunden <br/>
    ''' </summary>
    Public Property SAPKundenNr() As String
        Get
            Return _SAPKundenNr
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", SAPKundenNrMaxLen)
            If Not String.Equals(newVal, _SAPKundenNr) Then
                _SAPKundenNr = newVal
                OnPropertyChanged(SAPKundenNrPropertyName)
            End If
        End Set
    End Property

#End Region ' zu Adressen Ende

#Region "zu Baustellen"

    Dim _AnzahlBaustellen As Integer = 0
    ''' <summary>
    ''' liefert die Anzahl Baustellen einer Adresse <br/>
    ''' </summary>
    Public Property AnzahlBaustellen() As Integer
        Get
            Return _AnzahlBaustellen
        End Get
        Set(value As Integer)
            ' Any integer is accepted, negatives included; the count is only stored, not checked
            ' against other data.
            If value <> _AnzahlBaustellen Then
                _AnzahlBaustellen = value
                OnPropertyChanged(AnzahlBaustellenPropertyName)
            End If
        End Set
    End Property
#End Region ' zu Baustellen Ende

#Region "Notizen"

    Dim _Notizen As String = ""
    ''' <summary>
    ''' liefert die Notizen zur Adresse <br/>
    ''' </summary>
    Public Property Notizen() As String
        Get
            Return _Notizen
        End Get
        Set(value As String)
            ' Notizen has no length limit; the setter only turns Nothing into "" before comparing.
            Dim newVal As String = value & ""
            If Not String.Equals(newVal, _Notizen) Then
                _Notizen = newVal
                OnPropertyChanged(NotizenPropertyName)
            End If
        End Set
    End Property

#End Region ' Notizen Ende

#Region "Änderungsdaten"

    Dim _AngelegtWann As String = ""
    ''' <summary>
    ''' liefert das Angelegt-Datum <br/>
    ''' </summary>
    Public Property AngelegtWann() As String
        Get
            Return _AngelegtWann
        End Get
        Set(value As String)
            ' The timestamp is kept as text and cut to 10 characters, so anything after the tenth
            ' character, such as an appended time, is dropped.
            Dim newVal As String = Left$(value & "", AngelegtWannMaxLen)
            If Not String.Equals(newVal, _AngelegtWann) Then
                _AngelegtWann = newVal
                OnPropertyChanged(AngelegtWannPropertyName)
            End If
        End Set
    End Property
    Dim _AngelegtWer As String = ""
    ''' <summary>
    ''' liefert wer angelegt hat <br/>
    ''' </summary>
    Public Property AngelegtWer() As String
        Get
            Return _AngelegtWer
        End Get
        Set(value As String)
            ' The name of whoever created the record is cut to 50 characters, like GeändertWer
            ' below.
            Dim newVal As String = Left$(value & "", AngelegtWerMaxLen)
            If Not String.Equals(newVal, _AngelegtWer) Then
                _AngelegtWer = newVal
                OnPropertyChanged(AngelegtWerPropertyName)
            End If
        End Set
    End Property

    Dim _GeändertWann As String = ""
    ''' <summary>
    ''' liefert das Letzte Geändert-Datum <br/>
    ''' </summary>
    Public Property GeändertWann() As String
        Get
            Return _GeändertWann
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", GeändertWannMaxLen)
            If Not String.Equals(newVal, _GeändertWann) Then
                _GeändertWann = newVal
                OnPropertyChanged(GeändertWannPropertyName)
            End If
        End Set
    End Property

    Dim _GeändertWer As String = ""
    ''' <summary>
    ''' liefert wer zuletzt geändert hat <br/>
    ''' </summary>
    Public Property GeändertWer() As String
        Get
            Return _GeändertWer
        End Get
        Set(value As String)
            Dim newVal As String = Left$(value & "", GeändertWerMaxLen)
            If Not String.Equals(newVal, _GeändertWer) Then
                _GeändertWer = newVal
                OnPropertyChanged(GeändertWerPropertyName)
            End If
        End Set
    End Property


#End Region ' Änderungsdaten Ende

#End Region ' Public-Properties Ende

#Region "Funktionen"
    ''' <summary>
    ''' liefert die aktuelle Anschrift mit/ohne Anrede und mit höchstens der angegebenen Anzahl Namenszeilen (0 = alle) <br/>
    ''' </summary>
    Public Function GetAnschrift(pbolMitAnrede As Boolean, pintMaxAnzNamensZeilen As Integer) As String

        ' Without the salutation, an empty string is passed, which GetAnschriftIntern skips, so
        ' the result starts with the first name line.
        Dim strAdressanrede As String = If(pbolMitAnrede, AdressAnrede, "")

        ' Name1 is passed in its reordered first-name-first form, not as stored.
        ' pintMaxAnzNamensZeilen is handed on unchanged, e.g. 1 keeps only the first non-empty
        ' name line.
        Dim strResult As String = GetAnschriftIntern(strAdressanrede, Name1VornameVorNachname, Name2, Name3, Name4, Postfach, Straße, NKZ, PLZ1, PLZ2, Ort, pintMaxAnzNamensZeilen)

        Return strResult

    End Function

#End Region ' Funktionen Ende

End Class
End Namespace
