' Holds one contact-person entry as private backing fields. Each property reports real changes by
' name through the inherited OnPropertyChanged, and does so only after its field has been written.
' Text setters cut their input with Left; most use a literal length equal to the matching MaxLen
' constant, while eMail and SAPAnsprechNr read their constants directly. Adressgruppe is the only
' property that affects another. AdressKuerzel is recomputed from Adressgruppe on each read, so
' the Adressgruppe setter raises notifications for both names. Apart from that, the setters are
' independent and can run in any order.
Option Strict On
Option Explicit On

Imports Common.Classes

Namespace Common.Data.Entities

''' <summary>
''' Contact-person record with the same rules as the call-log record: equal values raise no event,
''' text is trimmed to MaxLen, and Nothing is stored as "".
''' </summary>
Public Class Ansprechpartner
    Inherits PropertyChangedBase

    Public Const AbteilungMaxLen As Integer = 20
    Public Const AbteilungPropertyName As String = "Abteilung"
    Dim _Abteilung As String = ""
    Public Property Abteilung() As String
        Get
            Return _Abteilung
        End Get
        Set(ByVal value As String)
            ' The cut uses the literal 20, not AbteilungMaxLen. The two are equal, but changing
            ' the constant alone would leave the stored length at 20.
            Dim temp = Left(If(value, ""), 20)
            If String.Equals(temp, _Abteilung) Then
                Return
            End If
            _Abteilung = temp
            OnPropertyChanged(AbteilungPropertyName)
        End Set
    End Property

    Public Const AdressgruppePropertyName As String = "Adressgruppe"
    ''' <summary>
    ''' This field is not initialised, so a new record starts at the enum's zero value.
    ''' </summary>
    Dim _Adressgruppe As EnumAdressgruppe
    Public Property Adressgruppe() As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
        Set(ByVal value As EnumAdressgruppe)
            ' Enum equality compares the underlying numbers. Assigning the value already stored,
            ' including the zero value on a new record, raises neither this event nor the
            ' AdressKuerzel one.
            If value = _Adressgruppe Then
                Return
            End If
            _Adressgruppe = value
            ' Adressgruppe is reported first and AdressKuerzel second. Both events follow the
            ' field write, so a handler for the first event that reads AdressKuerzel already gets
            ' the value computed from the new group.
            OnPropertyChanged(AdressgruppePropertyName)
            ' AdressKuerzel is computed from Adressgruppe and has no setter of its own, so its
            ' change can only be reported here. Without this line, bound displays of the short
            ' code would keep showing the old text.
            OnPropertyChanged(AdressKuerzelPropertyName)
        End Set
    End Property

    Public Const AdressKuerzelPropertyName As String = "AdressKuerzel"
    ''' <summary>
    ''' Computed on every read from Adressgruppe through Adresse.GetAdressKuerzel; nothing is
    ''' stored.
    ''' </summary>
    Public ReadOnly Property AdressKuerzel As String
        Get
            ' The group is read through the property, not the field. This class neither caches nor
            ' checks what Adresse.GetAdressKuerzel returns, so repeated reads call it again each
            ' time.
            Return Adresse.GetAdressKuerzel(Adressgruppe)
        End Get
    End Property

    Public Const AnredeMaxLen As Integer = 4
    Public Const AnredePropertyName As String = "Anrede"
    Dim _Anrede As String = ""
    Public Property Anrede() As String
        Get
            Return _Anrede
        End Get
        Set(ByVal value As String)
            ' The literal 4 does the cut, so "Herrn" is stored as "Herr".
            Dim temp = Left(If(value, ""), 4)
            If String.Equals(temp, _Anrede) Then
                Return
            End If
            _Anrede = temp
            OnPropertyChanged(AnredePropertyName)
        End Set
    End Property

    Public Const AutotelefonMaxLen As Integer = 20
    Public Const AutotelefonPropertyName As String = "Autotelefon"
    Dim _Autotelefon As String = ""
    Public Property Autotelefon() As String
        Get
            Return _Autotelefon
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), 20)
            If String.Equals(temp, _Autotelefon) Then
                Return
            End If
            _Autotelefon = temp
            OnPropertyChanged(AutotelefonPropertyName)
        End Set
    End Property

    Public Const eMailMaxLen As Integer = 100
    Public Const eMailPropertyName As String = "eMail"
    Dim _eMail As String = ""
    Public Property eMail() As String
        Get
            Return _eMail
        End Get
        Set(ByVal value As String)
            ' Unlike most setters here, this one uses the constant, so eMailMaxLen alone sets the
            ' trim length.
            Dim temp = Left(If(value, ""), eMailMaxLen)
            If String.Equals(temp, _eMail) Then
                Return
            End If
            _eMail = temp
            OnPropertyChanged(eMailPropertyName)
        End Set
    End Property

    Public Const ErreichbarMaxLen As Integer = 50
    Public Const ErreichbarPropertyName As String = "Erreichbar"
    Dim _Erreichbar As String = ""
    Public Property Erreichbar() As String
        Get
            Return _Erreichbar
        End Get
        Set(ByVal value As String)
            ' Free text of up to 50 characters; no time or format is parsed from it.
            Dim temp = Left(If(value, ""), 50)
            If String.Equals(temp, _Erreichbar) Then
                Return
            End If
            _Erreichbar = temp
            OnPropertyChanged(ErreichbarPropertyName)
        End Set
    End Property

    Public Const GeburtstagPropertyName As String = "Geburtstag"
    Dim _Geburtstag As Date? = Nothing

    Public Property Geburtstag() As Date?
        Get
            Return _Geburtstag
        End Get
        Set(ByVal value As Date?)
            ' As in the other Date? setters, setting Nothing always stores the value and raises
            ' the event.
            If value = _Geburtstag Then
                ' This point is reached only for two non-Nothing birthdays with equal ticks. A
                ' birthday stored with a time part therefore differs from the same day at midnight
                ' and raises the event.
                Return
            End If
            _Geburtstag = value
            OnPropertyChanged(GeburtstagPropertyName)
        End Set
    End Property

    Public Const KundenNrMaxLen As Integer = 7
    Public Const KundenNrPropertyName As String = "KundenNr"
    Dim _KundenNr As String = ""
    Public Property KundenNr() As String
        Get
            Return _KundenNr
        End Get
        Set(ByVal value As String)
            ' The cap of seven matches KundenNr in Anrufliste. Here the literal 7 sets the cut,
            ' while that setter reads its constant.
            Dim temp = Left(If(value, ""), 7)
            If String.Equals(temp, _KundenNr) Then
                Return
            End If
            _KundenNr = temp
            OnPropertyChanged(KundenNrPropertyName)
        End Set
    End Property

    Public Const NameMaxLen As Integer = 50
    Public Const NamePropertyName As String = "Name"
    Dim _Name As String = ""
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), 50)
            If String.Equals(temp, _Name) Then
                Return
            End If
            _Name = temp
            OnPropertyChanged(NamePropertyName)
        End Set
    End Property

    Public Const Name2MaxLen As Integer = 40
    Public Const Name2PropertyName As String = "Name2"
    Dim _Name2 As String = ""
    Public Property Name2() As String
        Get
            Return _Name2
        End Get
        Set(ByVal value As String)
            ' Name2, Name3 and Name4 are independent 40-character fields. Text that is too long
            ' for one field is simply cut; nothing carries the rest over to the next field.
            Dim temp = Left(If(value, ""), 40)
            If String.Equals(temp, _Name2) Then
                Return
            End If
            _Name2 = temp
            OnPropertyChanged(Name2PropertyName)
        End Set
    End Property

    Public Const Name3MaxLen As Integer = 40
    Public Const Name3PropertyName As String = "Name3"
    Dim _Name3 As String = ""
    Public Property Name3() As String
        Get
            Return _Name3
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), 40)
            If String.Equals(temp, _Name3) Then
                Return
            End If
            _Name3 = temp
            OnPropertyChanged(Name3PropertyName)
        End Set
    End Property

    Public Const Name4MaxLen As Integer = 40
    Public Const Name4PropertyName As String = "Name4"
    Dim _Name4 As String = ""
    Public Property Name4() As String
        Get
            Return _Name4
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), 40)
            If String.Equals(temp, _Name4) Then
                Return
            End If
            _Name4 = temp
            OnPropertyChanged(Name4PropertyName)
        End Set
    End Property

    Public Const NKZMaxLen As Integer = 3
    Public Const NKZPropertyName As String = "NKZ"
    Dim _NKZ As String = ""
    Public Property NKZ() As String
        Get
            Return _NKZ
        End Get
        Set(ByVal value As String)
            ' Only the first three characters are kept.
            Dim temp = Left(If(value, ""), 3)
            If String.Equals(temp, _NKZ) Then
                Return
            End If
            _NKZ = temp
            OnPropertyChanged(NKZPropertyName)
        End Set
    End Property

    Public Const NotizenPropertyName As String = "Notizen"
    Dim _Notizen As String = ""
    Public Property Notizen() As String
        Get
            Return _Notizen
        End Get
        Set(ByVal value As String)
            ' There is no length limit; only Nothing is mapped to "".
            Dim temp = If(value, "")
            If String.Equals(temp, _Notizen) Then
                Return
            End If
            _Notizen = temp
            OnPropertyChanged(NotizenPropertyName)
        End Set
    End Property

    Public Const OrtMaxLen As Integer = 40
    Public Const OrtPropertyName As String = "Ort"
    Dim _Ort As String = ""
    Public Property Ort() As String
        Get
            Return _Ort
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), 40)
            If String.Equals(temp, _Ort) Then
                Return
            End If
            _Ort = temp
            OnPropertyChanged(OrtPropertyName)
        End Set
    End Property

    Public Const PLZMaxLen As Integer = 5
    Public Const PLZPropertyName As String = "PLZ"
    Dim _PLZ As String = ""
    Public Property PLZ() As String
        Get
            Return _PLZ
        End Get
        Set(ByVal value As String)
            ' At most 5 characters are kept, so "123456" is stored as "12345".
            Dim temp = Left(If(value, ""), 5)
            If String.Equals(temp, _PLZ) Then
                Return
            End If
            _PLZ = temp
            OnPropertyChanged(PLZPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String = "RecordNr"
    Dim _RecordNr As Int32 = 0

    Public Property RecordNr() As Int32
        Get
            Return _RecordNr
        End Get
        Set(ByVal value As Int32)
            If value = _RecordNr Then
                Return
            End If
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Const SAPAnsprechNrMaxLen As Integer = 15
    Public Const SAPAnsprechNrPropertyName As String = "SAPAnsprechNr"
    Dim _SAPAnsprechNr As String = ""
    Public Property SAPAnsprechNr() As String
        Get
            Return _SAPAnsprechNr
        End Get
        Set(ByVal value As String)
            ' This setter reads SAPAnsprechNrMaxLen, so changing that constant alone changes the
            ' 15-character cap.
            Dim temp = Left(If(value, ""), SAPAnsprechNrMaxLen)
            If String.Equals(temp, _SAPAnsprechNr) Then
                Return
            End If
            _SAPAnsprechNr = temp
            OnPropertyChanged(SAPAnsprechNrPropertyName)
        End Set
    End Property

    Public Const StraßeMaxLen As Integer = 40
    ''' <summary>
    ''' This string must match the property name exactly, including the ß, or listeners bound by
    ''' name receive no notification.
    ''' </summary>
    Public Const StraßePropertyName As String = "Straße"
    Dim _Straße As String = ""
    Public Property Straße() As String
        Get
            Return _Straße
        End Get
        Set(ByVal value As String)
            ' Left counts the ß as a single UTF-16 character, so it uses one of the 40 places, the
            ' same as any other letter.
            Dim temp = Left(If(value, ""), 40)
            If String.Equals(temp, _Straße) Then
                Return
            End If
            _Straße = temp
            OnPropertyChanged(StraßePropertyName)
        End Set
    End Property

    Public Const TelefaxMaxLen As Integer = 20
    Public Const TelefaxPropertyName As String = "Telefax"
    Dim _Telefax As String = ""
    Public Property Telefax() As String
        Get
            Return _Telefax
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), 20)
            If String.Equals(temp, _Telefax) Then
                Return
            End If
            _Telefax = temp
            OnPropertyChanged(TelefaxPropertyName)
        End Set
    End Property

    Public Const TelefonMaxLen As Integer = 20
    Public Const TelefonPropertyName As String = "Telefon"
    Dim _Telefon As String = ""
    Public Property Telefon() As String
        Get
            Return _Telefon
        End Get
        Set(ByVal value As String)
            ' Telefon, Telefax and Autotelefon each cut at 20 using their own literal. None of
            ' them checks digits or separators, so any characters are stored.
            Dim temp = Left(If(value, ""), 20)
            If String.Equals(temp, _Telefon) Then
                Return
            End If
            _Telefon = temp
            OnPropertyChanged(TelefonPropertyName)
        End Set
    End Property

    Public Const TitelMaxLen As Integer = 20
    Public Const TitelPropertyName As String = "Titel"
    Dim _Titel As String = ""
    Public Property Titel() As String
        Get
            Return _Titel
        End Get
        Set(ByVal value As String)
            Dim temp = Left(If(value, ""), 20)
            If String.Equals(temp, _Titel) Then
                Return
            End If
            _Titel = temp
            OnPropertyChanged(TitelPropertyName)
        End Set
    End Property

End Class
End Namespace
