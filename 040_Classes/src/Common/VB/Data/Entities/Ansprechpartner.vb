' Holds one contact person's data as an object that announces its own changes. Each settable
' property keeps its value in a private field and calls the inherited OnPropertyChanged with a
' matching name constant, but only when the stored value really changes. String setters first cut
' the input to the paired MaxLen constant with Left, which also turns Nothing into an empty
' string, so string fields stay non-null and within their limit. ZuHaenden and AdressKuerzel have
' no field of their own and are computed on each read. The setters of Anrede, Name and
' Adressgruppe therefore also announce these computed values, so bound views re-read them.
Namespace Common.VB.Data.Entities

    Public Class Ansprechpartner
        Inherits Classes.PropertyChangedBase

        ''' <summary>
        ''' Each PropertyName constant is the text passed to OnPropertyChanged by the matching
        ''' setter, and each MaxLen constant is the cut-off that setter applies with Left. A name
        ''' constant must match its property's name exactly, or listeners will not connect the
        ''' notification to the property.
        ''' </summary>
        Public Const KundenNrPropertyName As String = "KundenNr"
        Public Const KundenNrMaxLen As Integer = 7

        Public Const AnredePropertyName As String = "Anrede"
        Public Const AnredeMaxLen As Integer = 4
        Public Const TitelPropertyName As String = "Titel"
        Public Const TitelMaxLen As Integer = 20

        ''' <summary>
        ''' ZuHaenden, AdressKuerzel, Adressgruppe, Geburtstag, Notizen and RecordNr have no MaxLen.
        ''' They are computed, not strings, or, for Notizen, text without a limit.
        ''' </summary>
        Public Const ZuHaendenPropertyName As String = "ZuHaenden"

        Public Const NamePropertyName As String = "Name"
        Public Const NameMaxLen As Integer = 50
        Public Const Name2PropertyName As String = "Name2"
        Public Const Name2MaxLen As Integer = 40
        Public Const Name3PropertyName As String = "Name3"
        Public Const Name3MaxLen As Integer = 40
        Public Const Name4PropertyName As String = "Name4"
        Public Const Name4MaxLen As Integer = 40

        Public Const StraßePropertyName As String = "Straße"
        Public Const StraßeMaxLen As Integer = 40
        Public Const PLZPropertyName As String = "PLZ"
        Public Const PLZMaxLen As Integer = 5
        Public Const OrtPropertyName As String = "Ort"
        Public Const OrtMaxLen As Integer = 40

        Public Const AdressKuerzelPropertyName As String = "AdressKuerzel"
        Public Const AdressgruppePropertyName As String = "Adressgruppe"

        Public Const NKZPropertyName As String = "NKZ"
        Public Const NKZMaxLen As Integer = 3

        Public Const TelefonPropertyName As String = "Telefon"
        Public Const TelefonMaxLen As Integer = 20
        Public Const TelefaxPropertyName As String = "Telefax"
        Public Const TelefaxMaxLen As Integer = 20
        Public Const AutotelefonPropertyName As String = "Autotelefon"
        Public Const AutotelefonMaxLen As Integer = 20
        Public Const eMailPropertyName As String = "eMail"
        Public Const eMailMaxLen As Integer = 100

        Public Const ErreichbarPropertyName As String = "Erreichbar"
        Public Const ErreichbarMaxLen As Integer = 50
        Public Const AbteilungPropertyName As String = "Abteilung"
        Public Const AbteilungMaxLen As Integer = 20
        Public Const GeburtstagPropertyName As String = "Geburtstag"
        Public Const NotizenPropertyName As String = "Notizen"

        Public Const SAPAnsprechNrPropertyName As String = "SAPAnsprechNr"
        Public Const SAPAnsprechNrMaxLen As Integer = 15

        Public Const RecordNrPropertyName As String = "RecordNr"


        ''' <summary>
        ''' String fields start as empty strings instead of Nothing, which matches what the setters
        ''' store, so the string properties never return Nothing.
        ''' </summary>
        Private _KundenNr As String = ""
        Private _Anrede As String = ""
        Private _Titel As String = ""
        Private _Name As String = ""
        Private _Name2 As String = ""
        Private _Name3 As String = ""
        Private _Name4 As String = ""
        Private _Straße As String = ""
        Private _PLZ As String = ""
        Private _Ort As String = ""
        Private _NKZ As String = ""
        Private _Telefon As String = ""
        Private _Telefax As String = ""
        Private _Autotelefon As String = ""
        Private _eMail As String = ""
        Private _Erreichbar As String = ""
        Private _Abteilung As String = ""
        ''' <summary>
        ''' This field has no initializer, so it starts at the enum's zero value, and assigning that
        ''' same value first raises no notification.
        ''' </summary>
        Private _Adressgruppe As EnumAdressgruppe
        Private _Geburtstag As Date? = Nothing
        Private _Notizen As String = ""
        Private _SAPAnsprechNr As String = ""
        Private _RecordNr As Integer = 0

        Public Property KundenNr As String
            Get
                Return _KundenNr
            End Get
            Set(value As String)
                ' Truncating before the comparison means the check runs on what would actually be
                ' stored. With a limit of 7, "12345678" is stored as "1234567", and a later
                ' "1234567X" is cut to the same text and returns without a notification.
                Value = Left(value, Ansprechpartner.KundenNrMaxLen)
                ' String.Equals compares ordinally and accepts Nothing, and the early return means
                ' assigning the current value again raises no PropertyChanged event.
                If String.Equals(value, _KundenNr) Then
                    Return
                End If
                _KundenNr = value
                OnPropertyChanged(KundenNrPropertyName)
            End Set
        End Property

        Public Property Anrede As String
            Get
                Return _Anrede
            End Get
            Set(value As String)
                ' Anrede is cut to 4 characters, so ZuHaenden never has to look past the first
                ' four.
                Value = Left(value, Ansprechpartner.AnredeMaxLen)
                If String.Equals(value, _Anrede) Then
                    Return
                End If
                _Anrede = value
                OnPropertyChanged(AnredePropertyName)
                ' ZuHaenden is built from Anrede, so its change is announced here as well, or a
                ' bound display would keep showing the old text.
                OnPropertyChanged(ZuHaendenPropertyName)
            End Set
        End Property

        Public Property Titel As String
            Get
                Return _Titel
            End Get
            Set(value As String)
                value = Left(value, Ansprechpartner.TitelMaxLen)
                If String.Equals(value, _Titel) Then
                    Return
                End If
                _Titel = value
                OnPropertyChanged(TitelPropertyName)
            End Set
        End Property


        ''' <summary>
        ''' ZuHaenden is built on every read from Anrede and Name. Select Case True takes the first
        ''' case whose test holds: Anrede "Herr" with Name "Meier" gives "z. Hd. Herrn Meier", "Fr."
        ''' gives "z. Hd. Frau Meier", and an unmatched Anrede such as "Dr." falls through to "z.
        ''' Hd. Meier".
        ''' </summary>
        Public ReadOnly Property ZuHaenden As String
            Get
                Dim ZuHd As String = ""
                ' An empty Anrede gives an empty result even when Name is set. Anrede is never
                ' Nothing here, because its setter always goes through Left.
                If Not String.IsNullOrEmpty(Me.Anrede) Then
                    Select Case True
                        ' Each salutation is checked once as a four-character word and once as a
                        ' three-character abbreviation, so "Herr" and "Hr." lead to the same
                        ' prefix.
                        Case Left(Me.Anrede, 4) = "Herr"
                            ZuHd = "z. Hd. Herrn " & Me.Name
                        Case Left(Me.Anrede, 3) = "Hr."
                            ZuHd = "z. Hd. Herrn " & Me.Name
                        Case Left(Me.Anrede, 4) = "Frau"
                            ZuHd = "z. Hd. Frau " & Me.Name
                        Case Left(Me.Anrede, 3) = "Fr."
                            ZuHd = "z. Hd. Frau " & Me.Name
                        Case Left(Me.Anrede, 4) = "Ehel"
                            ZuHd = "z. Hd. Eheleute " & Me.Name
                        Case Left(Me.Anrede, 4) = "Fami"
                            ZuHd = "z. Hd. Familie " & Me.Name
                        ' Any other non-empty Anrede is left out of the result, and only the name
                        ' follows the prefix.
                        Case Else
                            ZuHd = "z. Hd. " & Me.Name
                    End Select
                End If

                Return ZuHd
            End Get
        End Property


        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                ' Name keeps at most 50 characters, and ZuHaenden repeats it in full after its
                ' prefix.
                Value = Left(value, Ansprechpartner.NameMaxLen)
                If String.Equals(value, _Name) Then
                    Return
                End If
                _Name = value
                OnPropertyChanged(NamePropertyName)
                ' Name also feeds ZuHaenden, so that computed value is announced as changed too.
                OnPropertyChanged(ZuHaendenPropertyName)
            End Set
        End Property

        Public Property Name2 As String
            Get
                Return _Name2
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.Name2MaxLen)
                If String.Equals(value, _Name2) Then
                    Return
                End If
                _Name2 = value
                OnPropertyChanged(Name2PropertyName)
            End Set
        End Property

        Public Property Name3 As String
            Get
                Return _Name3
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.Name3MaxLen)
                If String.Equals(value, _Name3) Then
                    Return
                End If
                _Name3 = value
                OnPropertyChanged(Name3PropertyName)
            End Set
        End Property

        Public Property Name4 As String
            Get
                Return _Name4
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.Name4MaxLen)
                If String.Equals(value, _Name4) Then
                    Return
                End If
                _Name4 = value
                OnPropertyChanged(Name4PropertyName)
            End Set
        End Property

        Public Property Straße As String
            Get
                Return _Straße
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.StraßeMaxLen)
                If String.Equals(value, _Straße) Then
                    Return
                End If
                _Straße = value
                OnPropertyChanged(StraßePropertyName)
            End Set
        End Property

        Public Property PLZ As String
            Get
                Return _PLZ
            End Get
            Set(value As String)
                ' Only the length is limited to 5 characters; the content is stored as given.
                Value = Left(value, Ansprechpartner.PLZMaxLen)
                If String.Equals(value, _PLZ) Then
                    Return
                End If
                _PLZ = value
                OnPropertyChanged(PLZPropertyName)
            End Set
        End Property

        Public Property Ort As String
            Get
                Return _Ort
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.OrtMaxLen)
                If String.Equals(value, _Ort) Then
                    Return
                End If
                _Ort = value
                OnPropertyChanged(OrtPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' AdressKuerzel is computed on each read by passing Adressgruppe to
        ''' Adresse.GetAdressKuerzel. It has no field, and its changes are announced by the
        ''' Adressgruppe setter.
        ''' </summary>
        Public ReadOnly Property AdressKuerzel As String
            Get
                Return Adresse.GetAdressKuerzel(Me.Adressgruppe)
            End Get
        End Property

        Public Property Adressgruppe As EnumAdressgruppe
            Get
                Return _Adressgruppe
            End Get
            Set(value As EnumAdressgruppe)
                ' Enum values compare directly, so an equal value returns without notifying.
                If value = _Adressgruppe Then
                    Return
                End If
                _Adressgruppe = value
                OnPropertyChanged(AdressgruppePropertyName)
                ' AdressKuerzel depends on Adressgruppe, so listeners are told to re-read it as
                ' well.
                OnPropertyChanged(AdressKuerzelPropertyName)
            End Set
        End Property

        Public Property NKZ As String
            Get
                Return _NKZ
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.NKZMaxLen)
                If String.Equals(value, _NKZ) Then
                    Return
                End If
                _NKZ = value
                OnPropertyChanged(NKZPropertyName)
            End Set
        End Property


        Public Property Telefon As String
            Get
                Return _Telefon
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.TelefonMaxLen)
                If String.Equals(value, _Telefon) Then
                    Return
                End If
                _Telefon = value
                OnPropertyChanged(TelefonPropertyName)
            End Set
        End Property

        Public Property Telefax As String
            Get
                Return _Telefax
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.TelefaxMaxLen)
                If String.Equals(value, _Telefax) Then
                    Return
                End If
                _Telefax = value
                OnPropertyChanged(TelefaxPropertyName)
            End Set
        End Property

        Public Property Autotelefon As String
            Get
                Return _Autotelefon
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.AutotelefonMaxLen)
                If String.Equals(value, _Autotelefon) Then
                    Return
                End If
                _Autotelefon = value
                OnPropertyChanged(AutotelefonPropertyName)
            End Set
        End Property

        Public Property eMail As String
            Get
                Return _eMail
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.eMailMaxLen)
                If String.Equals(value, _eMail) Then
                    Return
                End If
                _eMail = value
                OnPropertyChanged(eMailPropertyName)
            End Set
        End Property


        Public Property Erreichbar As String
            Get
                Return _Erreichbar
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.ErreichbarMaxLen)
                If String.Equals(value, _Erreichbar) Then
                    Return
                End If
                _Erreichbar = value
                OnPropertyChanged(ErreichbarPropertyName)
            End Set
        End Property

        Public Property Abteilung As String
            Get
                Return _Abteilung
            End Get
            Set(value As String)
                Value = Left(value, Ansprechpartner.AbteilungMaxLen)
                If String.Equals(value, _Abteilung) Then
                    Return
                End If
                _Abteilung = value
                OnPropertyChanged(AbteilungPropertyName)
            End Set
        End Property

        Public Property Geburtstag As Date?
            Get
                Return _Geburtstag
            End Get
            Set(value As Date?)
                ' Nullable.Equals treats two Nothing values as equal, so clearing an already empty
                ' date stays silent, and clearing a set date is never skipped.
                If Nullable.Equals(value, _Geburtstag) Then
                    Return
                End If
                _Geburtstag = value
                OnPropertyChanged(GeburtstagPropertyName)
            End Set
        End Property

        Public Property Notizen As String
            Get
                Return _Notizen
            End Get
            Set(value As String)
                ' Notizen has no MaxLen. Concatenating "" only replaces Nothing with an empty
                ' string, so text of any length is stored, and assigning Nothing to an empty
                ' Notizen raises nothing.
                value = value & ""
                If String.Equals(value, _Notizen) Then
                    Return
                End If
                _Notizen = value
                OnPropertyChanged(NotizenPropertyName)
            End Set
        End Property

        Public Property SAPAnsprechNr As String
            Get
                Return _SAPAnsprechNr
            End Get
            Set(value As String)
                ' SAPAnsprechNr follows the same rule as the other string fields, with a limit of
                ' 15 characters.
                value = Left(value, Ansprechpartner.SAPAnsprechNrMaxLen)
                If String.Equals(value, _SAPAnsprechNr) Then
                    Return
                End If
                _SAPAnsprechNr = value
                OnPropertyChanged(SAPAnsprechNrPropertyName)
            End Set
        End Property

        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                ' RecordNr has no range check, so any integer is stored, including negative ones.
                If value = _RecordNr Then
                    Return
                End If
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End Set
        End Property


    End Class

End Namespace
