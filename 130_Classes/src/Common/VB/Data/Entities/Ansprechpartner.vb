' Holds one contact record as a set of change-notifying properties on top of PropertyChangedBase.
' Each string setter cuts the incoming text to its MaxLen constant and compares the result with
' the stored field. Only on a real change does it store the value and pass the property's name
' constant to OnPropertyChanged. Two read-only properties are computed on every read instead of
' being stored: AdressKuerzel from Adressgruppe, and ZuHaenden from Anrede and Name. For that
' reason the setters of those inputs also announce the derived names. The public name and length
' constants let callers use the same names and limits the setters use.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class Ansprechpartner
    Inherits PropertyChangedBase


#Region "Column Name Constants (public)"

    ''' <summary>
    ''' Each PropertyName constant below is the exact string a setter passes to OnPropertyChanged,
    ''' and each MaxLen is the number of characters that setter keeps. Renaming a property or
    ''' changing a limit means keeping its constant in step.
    ''' </summary>
    Public Const AbteilungPropertyName As String = "Abteilung"
    Public Const AbteilungMaxLen As Integer = 20

    ''' <summary>
    ''' Adressgruppe, AdressKuerzel, Geburtstag, Notizen, RecordNr and ZuHaenden have no MaxLen.
    ''' Their setters do not truncate, or, for the two read-only properties, there is no setter at
    ''' all.
    ''' </summary>
    Public Const AdressgruppePropertyName As String = "Adressgruppe"

    Public Const AdressKuerzelPropertyName As String = "AdressKuerzel"

    Public Const AnredePropertyName As String = "Anrede"
    ''' <summary>
    ''' Only four characters of Anrede are kept. ZuHaenden relies on this because it tests prefixes
    ''' of at most four characters, so those prefixes cover the whole stored value.
    ''' </summary>
    Public Const AnredeMaxLen As Integer = 4

    Public Const AutotelefonPropertyName As String = "Autotelefon"
    Public Const AutotelefonMaxLen As Integer = 20

    Public Const eMailPropertyName As String = "eMail"
    Public Const eMailMaxLen As Integer = 100

    Public Const ErreichbarPropertyName As String = "Erreichbar"
    Public Const ErreichbarMaxLen As Integer = 50

    Public Const GeburtstagPropertyName As String = "Geburtstag"

    Public Const KundenNrPropertyName As String = "KundenNr"
    Public Const KundenNrMaxLen As Integer = 7

    Public Const Name2PropertyName As String = "Name2"
    Public Const Name2MaxLen As Integer = 40

    Public Const Name3PropertyName As String = "Name3"
    Public Const Name3MaxLen As Integer = 40

    Public Const Name4PropertyName As String = "Name4"
    Public Const Name4MaxLen As Integer = 40

    Public Const NamePropertyName As String = "Name"
    Public Const NameMaxLen As Integer = 50

    Public Const NKZPropertyName As String = "NKZ"
    Public Const NKZMaxLen As Integer = 3

    Public Const NotizenPropertyName As String = "Notizen"

    Public Const OrtPropertyName As String = "Ort"
    Public Const OrtMaxLen As Integer = 40

    Public Const PLZPropertyName As String = "PLZ"
    Public Const PLZMaxLen As Integer = 5

    Public Const RecordNrPropertyName As String = "RecordNr"

    Public Const SAPAnsprechNrPropertyName As String = "SAPAnsprechNr"
    Public Const SAPAnsprechNrMaxLen As Integer = 15

    Public Const StraßePropertyName As String = "Straße"
    Public Const StraßeMaxLen As Integer = 40

    Public Const TelefaxPropertyName As String = "Telefax"
    Public Const TelefaxMaxLen As Integer = 20

    Public Const TelefonPropertyName As String = "Telefon"
    Public Const TelefonMaxLen As Integer = 20

    Public Const TitelPropertyName As String = "Titel"
    Public Const TitelMaxLen As Integer = 20

    ''' <summary>
    ''' ZuHaenden has no field of its own; this name is only announced by the Anrede and Name
    ''' setters so that listeners reread the computed text.
    ''' </summary>
    Public Const ZuHaendenPropertyName As String = "ZuHaenden"

#End Region


#Region "Member Variables"

    ''' <summary>
    ''' String fields start as empty strings, so the getters return "" and not Nothing before any
    ''' assignment.
    ''' </summary>
    Private _Abteilung As String = ""
    ''' <summary>
    ''' Has no initializer, so a new instance holds the enum's zero value until Adressgruppe is set.
    ''' </summary>
    Private _Adressgruppe As EnumAdressgruppe
    Private _Anrede As String = ""
    Private _Autotelefon As String = ""
    Private _eMail As String = ""
    Private _Erreichbar As String = ""
    ''' <summary>
    ''' Stays Nothing until a date is assigned, which stands for no stored birthday.
    ''' </summary>
    Private _Geburtstag As Date?
    Private _KundenNr As String = ""
    Private _Name As String = ""
    Private _Name2 As String = ""
    Private _Name3 As String = ""
    Private _Name4 As String = ""
    Private _NKZ As String = ""
    Private _Notizen As String = ""
    Private _Ort As String = ""
    Private _PLZ As String = ""
    Private _RecordNr As Integer = 0
    Private _SAPAnsprechNr As String = ""
    Private _Straße As String = ""
    Private _Telefax As String = ""
    Private _Telefon As String = ""
    Private _Titel As String = ""

#End Region


#Region "Properties"


    ''' <summary>
    ''' Gets or sets the value of Abteilung.
    ''' </summary>
    Public Property Abteilung As String
        Get
            Return _Abteilung
        End Get
        Set(ByVal value As String)
            ' Left keeps at most 20 characters, so a 25-character department text is stored as its
            ' first 20. The comparison below runs on the cut value, so assigning a longer text
            ' whose first 20 characters equal the stored value changes nothing and raises nothing.
            ' The other string setters follow this same pattern with their own limit.
            Dim tmp As String = Left(value, AbteilungMaxLen)

            ' String.Equals compares ordinally and case-sensitively, so changing only the case of
            ' a letter counts as a change and notifies.
            If Not String.Equals(tmp, _Abteilung) Then
                _Abteilung = tmp
                OnPropertyChanged(AbteilungPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Adressgruppe.
    ''' </summary>
    Public Property Adressgruppe As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
        Set(ByVal value As EnumAdressgruppe)

            If Not value = _Adressgruppe Then
                _Adressgruppe = value
                OnPropertyChanged(AdressgruppePropertyName)
                ' AdressKuerzel is computed from Adressgruppe, so its name is announced as well;
                ' without this, listeners would keep the old abbreviation.
                OnPropertyChanged(AdressKuerzelPropertyName)
            End If
        End Set
    End Property
    Public ReadOnly Property AdressKuerzel As String
        Get
            ' Nothing is cached; Adresse.GetAdressKuerzel is called with the current group on
            ' every read.
            Return Adresse.GetAdressKuerzel(Me.Adressgruppe)
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the value of Anrede.
    ''' </summary>
    Public Property Anrede As String
        Get
            Return _Anrede
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, AnredeMaxLen)

            If Not String.Equals(tmp, _Anrede) Then
                _Anrede = tmp
                OnPropertyChanged(AnredePropertyName)
                ' ZuHaenden is built from Anrede, so it is announced right after Anrede's own
                ' name.
                OnPropertyChanged(ZuHaendenPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Autotelefon.
    ''' </summary>
    Public Property Autotelefon As String
        Get
            Return _Autotelefon
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, AutotelefonMaxLen)

            If Not String.Equals(tmp, _Autotelefon) Then
                _Autotelefon = tmp
                OnPropertyChanged(AutotelefonPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of eMail.
    ''' </summary>
    Public Property eMail As String
        Get
            Return _eMail
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, eMailMaxLen)

            If Not String.Equals(tmp, _eMail) Then
                _eMail = tmp
                OnPropertyChanged(eMailPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Erreichbar.
    ''' </summary>
    Public Property Erreichbar As String
        Get
            Return _Erreichbar
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, ErreichbarMaxLen)

            If Not String.Equals(tmp, _Erreichbar) Then
                _Erreichbar = tmp
                OnPropertyChanged(ErreichbarPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Geburtstag.
    ''' </summary>
    Public Property Geburtstag As Date?
        Get
            Return _Geburtstag
        End Get
        Set(ByVal value As Date?)

            ' Nullable.Equals treats two Nothing values as equal. Setting or clearing the date
            ' counts as a change, while assigning Nothing while the value is already Nothing
            ' stays silent.
            If Not Nullable.Equals(value, _Geburtstag) Then
                _Geburtstag = value
                OnPropertyChanged(GeburtstagPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of KundenNr.
    ''' </summary>
    Public Property KundenNr As String
        Get
            Return _KundenNr
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, KundenNrMaxLen)

            If Not String.Equals(tmp, _KundenNr) Then
                _KundenNr = tmp
                OnPropertyChanged(KundenNrPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Name.
    ''' </summary>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, NameMaxLen)

            If Not String.Equals(tmp, _Name) Then
                _Name = tmp
                OnPropertyChanged(NamePropertyName)
                ' ZuHaenden also contains Name, so a name change announces it too.
                OnPropertyChanged(ZuHaendenPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Name2.
    ''' </summary>
    Public Property Name2 As String
        Get
            Return _Name2
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, Name2MaxLen)

            If Not String.Equals(tmp, _Name2) Then
                _Name2 = tmp
                OnPropertyChanged(Name2PropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Name3.
    ''' </summary>
    Public Property Name3 As String
        Get
            Return _Name3
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, Name3MaxLen)

            If Not String.Equals(tmp, _Name3) Then
                _Name3 = tmp
                OnPropertyChanged(Name3PropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Name4.
    ''' </summary>
    Public Property Name4 As String
        Get
            Return _Name4
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, Name4MaxLen)

            If Not String.Equals(tmp, _Name4) Then
                _Name4 = tmp
                OnPropertyChanged(Name4PropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of NKZ.
    ''' </summary>
    Public Property NKZ As String
        Get
            Return _NKZ
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, NKZMaxLen)

            If Not String.Equals(tmp, _NKZ) Then
                _NKZ = tmp
                OnPropertyChanged(NKZPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Notizen.
    ''' </summary>
    Public Property Notizen As String
        Get
            Return _Notizen
        End Get
        Set(ByVal value As String)
            ' Notizen has no length limit; Nothing is only replaced by an empty string. The field
            ' therefore never holds Nothing, and assigning Nothing over an empty text stays
            ' silent.
            Dim tmp As String = If(value, "")

            If Not String.Equals(tmp, _Notizen) Then
                _Notizen = tmp
                OnPropertyChanged(NotizenPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Ort.
    ''' </summary>
    Public Property Ort As String
        Get
            Return _Ort
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, OrtMaxLen)

            If Not String.Equals(tmp, _Ort) Then
                _Ort = tmp
                OnPropertyChanged(OrtPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of PLZ.
    ''' </summary>
    Public Property PLZ As String
        Get
            Return _PLZ
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, PLZMaxLen)

            If Not String.Equals(tmp, _PLZ) Then
                _PLZ = tmp
                OnPropertyChanged(PLZPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of RecordNr.
    ''' </summary>
    Public Property RecordNr As Integer
        Get
            Return _RecordNr
        End Get
        Set(ByVal value As Integer)

            ' Plain integer comparison: assigning the record number it already holds raises
            ' nothing.
            If Not value = _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of SAPAnsprechNr.
    ''' </summary>
    Public Property SAPAnsprechNr As String
        Get
            Return _SAPAnsprechNr
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, SAPAnsprechNrMaxLen)

            If Not String.Equals(tmp, _SAPAnsprechNr) Then
                _SAPAnsprechNr = tmp
                OnPropertyChanged(SAPAnsprechNrPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Straße.
    ''' </summary>
    Public Property Straße As String
        Get
            Return _Straße
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, StraßeMaxLen)

            If Not String.Equals(tmp, _Straße) Then
                _Straße = tmp
                OnPropertyChanged(StraßePropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Telefax.
    ''' </summary>
    Public Property Telefax As String
        Get
            Return _Telefax
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, TelefaxMaxLen)

            If Not String.Equals(tmp, _Telefax) Then
                _Telefax = tmp
                OnPropertyChanged(TelefaxPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Telefon.
    ''' </summary>
    Public Property Telefon As String
        Get
            Return _Telefon
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, TelefonMaxLen)

            If Not String.Equals(tmp, _Telefon) Then
                _Telefon = tmp
                OnPropertyChanged(TelefonPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Titel.
    ''' </summary>
    Public Property Titel As String
        Get
            Return _Titel
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, TitelMaxLen)

            If Not String.Equals(tmp, _Titel) Then
                _Titel = tmp
                OnPropertyChanged(TitelPropertyName)
            End If
        End Set
    End Property
    Public ReadOnly Property ZuHaenden As String
        Get
            ' Stays empty when Anrede is empty, so a contact without a salutation gets no
            ' attention line at all.
            Dim res As String = ""
            If Not String.IsNullOrEmpty(Anrede) Then
                ' Select Case True runs the first Case whose condition is True, checked from top
                ' to bottom. Because Anrede holds at most four characters, Left(Anrede, 4) is the
                ' whole stored value and Left(Anrede, 3) is its first three.
                Select Case True
                    Case Left(Anrede, 4) = "Herr"
                        ' Example: Anrede "Herr" and Name "Test" give "z. Hd. Herrn Test".
                        res = "z. Hd. Herrn " & Name
                    ' Anrede "Hr." fails the check above, because Left returns only "Hr." and not
                    ' "Herr", and then matches here with the same output as "Herr".
                    Case Left(Anrede, 3) = "Hr."
                        res = "z. Hd. Herrn " & Name
                    Case Left(Anrede, 4) = "Frau"
                        res = "z. Hd. Frau " & Name
                    ' "Fr." reaches this case because "Frau" was tested first and did not match.
                    Case Left(Anrede, 3) = "Fr."
                        res = "z. Hd. Frau " & Name
                    ' A longer salutation such as "Eheleute" is stored as "Ehel" by the
                    ' four-character limit and lands here; "Familie" is stored as "Fami" and
                    ' matches the next case.
                    Case Left(Anrede, 4) = "Ehel"
                        res = "z. Hd. Eheleute " & Name
                    Case Left(Anrede, 4) = "Fami"
                        res = "z. Hd. Familie " & Name
                    Case Else
                        ' Any other salutation, for example "Dr.", gets only the generic prefix:
                        ' "z. Hd. Test". An empty Name still yields the prefix with a trailing
                        ' space.
                        res = "z. Hd. " & Name
                End Select

            End If
            Return res
        End Get
    End Property

#End Region

End Class
End Namespace
