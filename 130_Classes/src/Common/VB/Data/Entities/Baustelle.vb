' Holds one record of address, contact and bookkeeping fields as change-notifying properties on
' PropertyChangedBase. String setters are cut to their MaxLen constants, and every setter notifies
' only on a real change. The read-only Anschrift is assembled on each read by GetAnschrift from
' Name, Straße, Land, PLZ and Ort. Each of those five setters therefore announces Anschrift after
' its own name, so listeners refresh the address block. Bemerkungen is the one string without a
' length limit, and Nothing there becomes an empty string.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class Baustelle
    Inherits PropertyChangedBase


#Region "Column Name Constants (public)"

    Public Const AdressgruppePropertyName As String = "Adressgruppe"

    Public Const AngelegtWannPropertyName As String = "AngelegtWann"
    Public Const AngelegtWannMaxLen As Integer = 10

    Public Const AngelegtWerPropertyName As String = "AngelegtWer"
    Public Const AngelegtWerMaxLen As Integer = 50

    ''' <summary>
    ''' Anschrift has neither field nor limit; its name is only announced by the setters of the five
    ''' fields it is built from.
    ''' </summary>
    Public Const AnschriftPropertyName As String = "Anschrift"

    Public Const BauleiterPropertyName As String = "Bauleiter"
    Public Const BauleiterMaxLen As Integer = 40

    Public Const BaustellenNrPropertyName As String = "BaustellenNr"

    ''' <summary>
    ''' No MaxLen here: the Bemerkungen setter keeps the full text.
    ''' </summary>
    Public Const BemerkungenPropertyName As String = "Bemerkungen"

    ''' <summary>
    ''' Datum is an Integer, compared and stored as a plain number without any date conversion.
    ''' </summary>
    Public Const DatumPropertyName As String = "Datum"

    Public Const GeändertWannPropertyName As String = "GeändertWann"
    Public Const GeändertWannMaxLen As Integer = 10

    Public Const GeändertWerPropertyName As String = "GeändertWer"
    Public Const GeändertWerMaxLen As Integer = 50

    Public Const KundenNrPropertyName As String = "KundenNr"
    Public Const KundenNrMaxLen As Integer = 7

    Public Const LandPropertyName As String = "Land"
    Public Const LandMaxLen As Integer = 3

    Public Const NamePropertyName As String = "Name"
    Public Const NameMaxLen As Integer = 40

    Public Const OrtPropertyName As String = "Ort"
    Public Const OrtMaxLen As Integer = 40

    Public Const PLZPropertyName As String = "PLZ"
    Public Const PLZMaxLen As Integer = 5

    Public Const RecordNrPropertyName As String = "RecordNr"

    Public Const StraßePropertyName As String = "Straße"
    Public Const StraßeMaxLen As Integer = 40

    Public Const SuchwortPropertyName As String = "Suchwort"
    Public Const SuchwortMaxLen As Integer = 50

    Public Const TelefaxPropertyName As String = "Telefax"
    Public Const TelefaxMaxLen As Integer = 20

    Public Const Telefon1PropertyName As String = "Telefon1"
    Public Const Telefon1MaxLen As Integer = 20

    Public Const Telefon2PropertyName As String = "Telefon2"
    Public Const Telefon2MaxLen As Integer = 20
#End Region


#Region "Member Variables"

    ''' <summary>
    ''' Has no initializer, so a new instance holds the enum's zero value.
    ''' </summary>
    Private _Adressgruppe As EnumAdressgruppe
    Private _AngelegtWann As String = ""
    Private _AngelegtWer As String = ""
    Private _Bauleiter As String = ""
    Private _BaustellenNr As Integer = 0
    Private _Bemerkungen As String = ""
    Private _Datum As Integer = 0
    Private _GeändertWann As String = ""
    Private _GeändertWer As String = ""
    Private _KundenNr As String = ""
    Private _Land As String = ""
    Private _Name As String = ""
    Private _Ort As String = ""
    Private _PLZ As String = ""
    Private _RecordNr As Integer = 0
    Private _Straße As String = ""
    Private _Suchwort As String = ""
    Private _Telefax As String = ""
    Private _Telefon1 As String = ""
    Private _Telefon2 As String = ""

#End Region


#Region "Properties"


    ''' <summary>
    ''' Gets or sets the value of Adressgruppe.
    ''' </summary>
    Public Property Adressgruppe As EnumAdressgruppe
        Get
            Return _Adressgruppe
        End Get
        Set(ByVal value As EnumAdressgruppe)

            ' No other property here is computed from Adressgruppe, so only its own name is
            ' announced.
            If Not value = _Adressgruppe Then
                _Adressgruppe = value
                OnPropertyChanged(AdressgruppePropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of AngelegtWann.
    ''' </summary>
    Public Property AngelegtWann As String
        Get
            Return _AngelegtWann
        End Get
        Set(ByVal value As String)
            ' AngelegtWann is a string cut to 10 characters; no date parsing happens here, and the
            ' same holds for GeändertWann.
            Dim tmp As String = Left(value, AngelegtWannMaxLen)

            If Not String.Equals(tmp, _AngelegtWann) Then
                _AngelegtWann = tmp
                OnPropertyChanged(AngelegtWannPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of AngelegtWer.
    ''' </summary>
    Public Property AngelegtWer As String
        Get
            Return _AngelegtWer
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, AngelegtWerMaxLen)

            If Not String.Equals(tmp, _AngelegtWer) Then
                _AngelegtWer = tmp
                OnPropertyChanged(AngelegtWerPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Rebuilt on every read, so it always reflects the current fields; Land is passed as
    ''' GetAnschrift's third argument.
    ''' </summary>
    Public ReadOnly Property Anschrift As String
        Get
            Return GetAnschrift(Name, Straße, Land, PLZ, Ort)
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets the value of Bauleiter.
    ''' </summary>
    Public Property Bauleiter As String
        Get
            Return _Bauleiter
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, BauleiterMaxLen)

            If Not String.Equals(tmp, _Bauleiter) Then
                _Bauleiter = tmp
                OnPropertyChanged(BauleiterPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of BaustellenNr.
    ''' </summary>
    Public Property BaustellenNr As Integer
        Get
            Return _BaustellenNr
        End Get
        Set(ByVal value As Integer)

            If Not value = _BaustellenNr Then
                _BaustellenNr = value
                OnPropertyChanged(BaustellenNrPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Bemerkungen.
    ''' </summary>
    Public Property Bemerkungen As String
        Get
            Return _Bemerkungen
        End Get
        Set(ByVal value As String)
            ' Nothing is replaced by an empty string and no truncation happens, so the field never
            ' holds Nothing.
            Dim tmp As String = If(value, "")

            If Not String.Equals(tmp, _Bemerkungen) Then
                _Bemerkungen = tmp
                OnPropertyChanged(BemerkungenPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Datum.
    ''' </summary>
    Public Property Datum As Integer
        Get
            Return _Datum
        End Get
        Set(ByVal value As Integer)

            ' Plain integer comparison: assigning the stored number again is silent.
            If Not value = _Datum Then
                _Datum = value
                OnPropertyChanged(DatumPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of GeändertWann.
    ''' </summary>
    Public Property GeändertWann As String
        Get
            Return _GeändertWann
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, GeändertWannMaxLen)

            If Not String.Equals(tmp, _GeändertWann) Then
                _GeändertWann = tmp
                OnPropertyChanged(GeändertWannPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of GeändertWer.
    ''' </summary>
    Public Property GeändertWer As String
        Get
            Return _GeändertWer
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, GeändertWerMaxLen)

            If Not String.Equals(tmp, _GeändertWer) Then
                _GeändertWer = tmp
                OnPropertyChanged(GeändertWerPropertyName)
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
    ''' Gets or sets the value of Land.
    ''' </summary>
    Public Property Land As String
        Get
            Return _Land
        End Get
        Set(ByVal value As String)
            ' Land keeps three characters, which GetAnschrift writes before the postal code.
            Dim tmp As String = Left(value, LandMaxLen)

            If Not String.Equals(tmp, _Land) Then
                _Land = tmp
                OnPropertyChanged(LandPropertyName)
                ' Land is part of Anschrift, so the derived name follows Land's own; the Name,
                ' Ort, PLZ and Straße setters do the same.
                OnPropertyChanged(AnschriftPropertyName)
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
                OnPropertyChanged(AnschriftPropertyName)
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
                OnPropertyChanged(AnschriftPropertyName)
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
                OnPropertyChanged(AnschriftPropertyName)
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

            If Not value = _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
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
                OnPropertyChanged(AnschriftPropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Suchwort.
    ''' </summary>
    Public Property Suchwort As String
        Get
            Return _Suchwort
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, SuchwortMaxLen)

            If Not String.Equals(tmp, _Suchwort) Then
                _Suchwort = tmp
                OnPropertyChanged(SuchwortPropertyName)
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
    ''' Gets or sets the value of Telefon1.
    ''' </summary>
    Public Property Telefon1 As String
        Get
            Return _Telefon1
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, Telefon1MaxLen)

            If Not String.Equals(tmp, _Telefon1) Then
                _Telefon1 = tmp
                OnPropertyChanged(Telefon1PropertyName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value of Telefon2.
    ''' </summary>
    Public Property Telefon2 As String
        Get
            Return _Telefon2
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, Telefon2MaxLen)

            If Not String.Equals(tmp, _Telefon2) Then
                _Telefon2 = tmp
                OnPropertyChanged(Telefon2PropertyName)
            End If
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Builds an address block of up to three lines and skips any part that is Nothing or empty.
    ''' Each written line ends in vbNewLine (carriage return plus line feed). It is Shared because
    ''' it reads only its arguments, not instance state.
    ''' </summary>
    Private Shared Function GetAnschrift(ByVal pstrName As String,
                                         ByVal pstrStraße As String,
                                         ByVal pstrNKZ As String,
                                         ByVal pstrPLZ As String,
                                         ByVal pstrOrt As String) As String
        Dim res As String = ""
        ' Name and street each form their own line, and only when present.
        If Not String.IsNullOrEmpty(pstrName) Then res &= pstrName & vbNewLine
        If Not String.IsNullOrEmpty(pstrStraße) Then res &= pstrStraße & vbNewLine
        ' The location line is written when any of the three parts is present. Or evaluates all
        ' three checks, which only read their arguments.
        If Not String.IsNullOrEmpty(pstrNKZ) Or
           Not String.IsNullOrEmpty(pstrPLZ) Or
           Not String.IsNullOrEmpty(pstrOrt) Then
            ' The third argument is written followed directly by a hyphen, before the postal code.
            If Not String.IsNullOrEmpty(pstrNKZ) Then res &= pstrNKZ & "-"
            ' Trim removes the space left by a missing PLZ or Ort. For example, "D", "12345" and
            ' "Berlin" give "D-12345 Berlin". An empty PLZ with Ort "Berlin" gives "Berlin", and
            ' "D" alone gives "D-".
            res &= (pstrPLZ & " " & pstrOrt).Trim & vbNewLine
        End If
        ' Returns "" when all five parts are empty; otherwise the text ends with a line break.
        ' Example: "Lager", "Weg 1", "D", "12345" and "Berlin" give the three lines Lager, Weg 1
        ' and D-12345 Berlin, each followed by vbNewLine.
        Return res
    End Function

End Class
End Namespace
