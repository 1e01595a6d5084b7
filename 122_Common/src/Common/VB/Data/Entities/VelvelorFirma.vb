' Holds one record of text fields plus an Integer RecordNr, and reports its own changes through
' the inherited OnPropertyChanged. Every string setter takes the same path: it cuts the incoming
' value with Left to the matching MaxLen constant, compares the result ordinally with the stored
' field, and exits if they are equal. Otherwise it replaces the field and calls OnPropertyChanged
' with the matching PropertyName constant. The constants at the top are shared by the setters and
' any outside code that needs the limits or names. Every field starts at an empty string or at
' zero.
Namespace Common.VB.Data.Entities
    Public Class VelvelorFirma
        Inherits Common.VB.Classes.PropertyChangedBase

        ''' <summary>
        ''' MaxLen constants are the lengths passed to Left in the setters, so a value of 0 would
        ''' make that property always store an empty string, and a negative value would make every
        ''' assignment throw ArgumentException.
        ''' </summary>
        Public Const AngelegtWannMaxLen As Integer = 10
        ''' <summary>
        ''' Each PropertyName constant spells its property's name exactly and is the only name
        ''' handed to OnPropertyChanged, so renaming a property without its constant leaves the
        ''' notified name at the old one.
        ''' </summary>
        Public Const AngelegtWannPropertyName As String = "AngelegtWann"
        Public Const AngelegtWerMaxLen As Integer = 50
        Public Const AngelegtWerPropertyName As String = "AngelegtWer"
        ''' <summary>
        ''' Firmen allows 255 characters while the similar Firmenname allows only 50; they are
        ''' separate fields with separate limits.
        ''' </summary>
        Public Const FirmenMaxLen As Integer = 255
        Public Const FirmennameMaxLen As Integer = 50
        Public Const FirmennamePropertyName As String = "Firmenname"
        Public Const FirmenPropertyName As String = "Firmen"
        Public Const GeändertWannMaxLen As Integer = 10
        Public Const GeändertWannPropertyName As String = "GeändertWann"
        Public Const GeändertWerMaxLen As Integer = 50
        Public Const GeändertWerPropertyName As String = "GeändertWer"
        Public Const LagerdMaxLen As Integer = 255
        Public Const LagerdPropertyName As String = "Lagerd"
        Public Const MitarbMaxLen As Integer = 255
        Public Const MitarbPropertyName As String = "Mitarb"
        Public Const NachkaMaxLen As Integer = 255
        Public Const NachkaPropertyName As String = "Nachka"
        Public Const ProjekMaxLen As Integer = 255
        Public Const ProjekPropertyName As String = "Projek"
        ''' <summary>
        ''' RecordNr has a name constant but no MaxLen, since its setter stores the Integer
        ''' unchanged.
        ''' </summary>
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const ReparaMaxLen As Integer = 255
        Public Const ReparaPropertyName As String = "Repara"
        Public Const SAdresMaxLen As Integer = 255
        Public Const SAdresPropertyName As String = "SAdres"
        Public Const SArchiMaxLen As Integer = 255
        Public Const SArchiPropertyName As String = "SArchi"
        Public Const SArtikMaxLen As Integer = 255
        Public Const SArtikPropertyName As String = "SArtik"
        Public Const SInterMaxLen As Integer = 255
        Public Const SInterPropertyName As String = "SInter"
        Public Const SKundeMaxLen As Integer = 255
        Public Const SKundePropertyName As String = "SKunde"
        Public Const SLeistMaxLen As Integer = 255
        Public Const SLeistPropertyName As String = "SLeist"
        Public Const SLiefeMaxLen As Integer = 255
        Public Const SLiefePropertyName As String = "SLiefe"
        Public Const StatisMaxLen As Integer = 255
        Public Const StatisPropertyName As String = "Statis"

        ''' <summary>
        ''' Starting at an empty string rather than Nothing means a fresh instance already equals an
        ''' assigned Nothing, because Left turns Nothing into an empty string, so that assignment
        ''' raises no notification.
        ''' </summary>
        Private _AngelegtWann As String = ""
        Public Property AngelegtWann As String
            Get
                Return _AngelegtWann
            End Get
            Set(value As String)
                ' Left returns the first 10 characters, the whole string when it is shorter, and
                ' an empty string for Nothing; for example the 12-character value ABCDEFGHIJKL is
                ' stored as ABCDEFGHIJ.
                Dim newValue As String = Left(value, AngelegtWannMaxLen)
                ' The comparison runs on the truncated value, so assigning ABCDEFGHIJXY while
                ' ABCDEFGHIJ is stored changes nothing and notifies nothing; String.Equals is
                ' ordinal and case-sensitive, so abc over ABC does count as a change.
                If String.Equals(newValue, _AngelegtWann) Then
                    Exit Property
                End If

                ' The field is written before OnPropertyChanged is called, so anything reacting to
                ' that call already reads the new value through the getter.
                _AngelegtWann = newValue
                OnPropertyChanged(AngelegtWannPropertyName)
            End Set
        End Property

        Private _AngelegtWer As String = ""
        Public Property AngelegtWer As String
            Get
                Return _AngelegtWer
            End Get
            Set(value As String)
                ' Cut to 50 characters: a 60-character value keeps its first 50, and the other 10
                ' are dropped without any error.
                Dim newValue As String = Left(value, AngelegtWerMaxLen)
                If String.Equals(newValue, _AngelegtWer) Then
                    Exit Property
                End If

                _AngelegtWer = newValue
                OnPropertyChanged(AngelegtWerPropertyName)
            End Set
        End Property

        Private _Firmen As String = ""
        Public Property Firmen As String
            Get
                Return _Firmen
            End Get
            Set(value As String)
                ' With a 255 limit, a value of exactly 255 characters passes unchanged and a 256th
                ' character is silently dropped.
                Dim newValue As String = Left(value, FirmenMaxLen)
                If String.Equals(newValue, _Firmen) Then
                    Exit Property
                End If

                _Firmen = newValue
                OnPropertyChanged(FirmenPropertyName)
            End Set
        End Property

        Private _Firmenname As String = ""
        Public Property Firmenname As String
            Get
                Return _Firmenname
            End Get
            Set(value As String)
                ' Only 50 characters survive here, so copying a full 255-character Firmen value
                ' into Firmenname keeps just its first 50.
                Dim newValue As String = Left(value, FirmennameMaxLen)
                If String.Equals(newValue, _Firmenname) Then
                    Exit Property
                End If

                _Firmenname = newValue
                OnPropertyChanged(FirmennamePropertyName)
            End Set
        End Property

        Private _GeändertWann As String = ""
        Public Property GeändertWann As String
            Get
                Return _GeändertWann
            End Get
            Set(value As String)
                ' Shares the 10-character limit of AngelegtWann, so longer text is shortened the
                ' same way before it is compared.
                Dim newValue As String = Left(value, GeändertWannMaxLen)
                If String.Equals(newValue, _GeändertWann) Then
                    Exit Property
                End If

                _GeändertWann = newValue
                OnPropertyChanged(GeändertWannPropertyName)
            End Set
        End Property

        Private _GeändertWer As String = ""
        Public Property GeändertWer As String
            Get
                Return _GeändertWer
            End Get
            Set(value As String)
                ' Same 50-character limit as AngelegtWer.
                Dim newValue As String = Left(value, GeändertWerMaxLen)
                If String.Equals(newValue, _GeändertWer) Then
                    Exit Property
                End If

                _GeändertWer = newValue
                OnPropertyChanged(GeändertWerPropertyName)
            End Set
        End Property

        Private _Lagerd As String = ""
        Public Property Lagerd As String
            Get
                Return _Lagerd
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, LagerdMaxLen)
                ' Because equality is checked after truncation, several different over-long
                ' strings that share their first 255 characters raise OnPropertyChanged only on
                ' the first of those assignments.
                If String.Equals(newValue, _Lagerd) Then
                    Exit Property
                End If

                _Lagerd = newValue
                OnPropertyChanged(LagerdPropertyName)
            End Set
        End Property

        Private _Mitarb As String = ""
        Public Property Mitarb As String
            Get
                Return _Mitarb
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, MitarbMaxLen)
                ' Assigning Nothing stores an empty string, and if the field is already empty the
                ' setter exits without notifying.
                If String.Equals(newValue, _Mitarb) Then
                    Exit Property
                End If

                _Mitarb = newValue
                OnPropertyChanged(MitarbPropertyName)
            End Set
        End Property

        Private _Nachka As String = ""
        Public Property Nachka As String
            Get
                Return _Nachka
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, NachkaMaxLen)
                ' The early exit is what keeps a repeated assignment of the current value from
                ' producing a second notification.
                If String.Equals(newValue, _Nachka) Then
                    Exit Property
                End If

                _Nachka = newValue
                OnPropertyChanged(NachkaPropertyName)
            End Set
        End Property

        Private _Projek As String = ""
        Public Property Projek As String
            Get
                Return _Projek
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, ProjekMaxLen)
                If String.Equals(newValue, _Projek) Then
                    Exit Property
                End If

                _Projek = newValue
                OnPropertyChanged(ProjekPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' RecordNr defaults to 0, so assigning 0 to a fresh instance raises no notification; the
        ''' first non-zero assignment does.
        ''' </summary>
        Private _RecordNr As Integer = 0
        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                ' No limit or conversion is applied: any Integer, negative values included, is
                ' stored as given.
                Dim newValue As Integer = value
                If newValue = _RecordNr Then
                    Exit Property
                End If

                _RecordNr = newValue
                OnPropertyChanged(RecordNrPropertyName)
            End Set
        End Property

        Private _Repara As String = ""
        Public Property Repara As String
            Get
                Return _Repara
            End Get
            Set(value As String)
                ' Repara is cut at 255 characters like the other long text fields.
                Dim newValue As String = Left(value, ReparaMaxLen)
                If String.Equals(newValue, _Repara) Then
                    Exit Property
                End If

                _Repara = newValue
                OnPropertyChanged(ReparaPropertyName)
            End Set
        End Property

        Private _SAdres As String = ""
        Public Property SAdres As String
            Get
                Return _SAdres
            End Get
            Set(value As String)
                ' This and each following S-prefixed property use the 255 limit, so for example a
                ' 300-character value stores its first 255 characters and notifies only if those
                ' differ from the stored text.
                Dim newValue As String = Left(value, SAdresMaxLen)
                If String.Equals(newValue, _SAdres) Then
                    Exit Property
                End If

                _SAdres = newValue
                OnPropertyChanged(SAdresPropertyName)
            End Set
        End Property

        Private _SArchi As String = ""
        Public Property SArchi As String
            Get
                Return _SArchi
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, SArchiMaxLen)
                If String.Equals(newValue, _SArchi) Then
                    Exit Property
                End If

                _SArchi = newValue
                OnPropertyChanged(SArchiPropertyName)
            End Set
        End Property

        Private _SArtik As String = ""
        Public Property SArtik As String
            Get
                Return _SArtik
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, SArtikMaxLen)
                If String.Equals(newValue, _SArtik) Then
                    Exit Property
                End If

                _SArtik = newValue
                OnPropertyChanged(SArtikPropertyName)
            End Set
        End Property

        Private _SInter As String = ""
        Public Property SInter As String
            Get
                Return _SInter
            End Get
            Set(value As String)
                ' A value that differs from the stored one only beyond position 255 is treated as
                ' unchanged.
                Dim newValue As String = Left(value, SInterMaxLen)
                If String.Equals(newValue, _SInter) Then
                    Exit Property
                End If

                _SInter = newValue
                OnPropertyChanged(SInterPropertyName)
            End Set
        End Property

        Private _SKunde As String = ""
        Public Property SKunde As String
            Get
                Return _SKunde
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, SKundeMaxLen)
                If String.Equals(newValue, _SKunde) Then
                    Exit Property
                End If

                _SKunde = newValue
                OnPropertyChanged(SKundePropertyName)
            End Set
        End Property

        Private _SLeist As String = ""
        Public Property SLeist As String
            Get
                Return _SLeist
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, SLeistMaxLen)
                If String.Equals(newValue, _SLeist) Then
                    Exit Property
                End If

                _SLeist = newValue
                OnPropertyChanged(SLeistPropertyName)
            End Set
        End Property

        Private _SLiefe As String = ""
        Public Property SLiefe As String
            Get
                Return _SLiefe
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, SLiefeMaxLen)
                If String.Equals(newValue, _SLiefe) Then
                    Exit Property
                End If

                _SLiefe = newValue
                OnPropertyChanged(SLiefePropertyName)
            End Set
        End Property

        Private _Statis As String = ""
        Public Property Statis As String
            Get
                Return _Statis
            End Get
            Set(value As String)
                Dim newValue As String = Left(value, StatisMaxLen)
                ' Statis is the last 255-character field; characters past position 255, trailing
                ' spaces included, are dropped before the comparison.
                If String.Equals(newValue, _Statis) Then
                    Exit Property
                End If

                _Statis = newValue
                OnPropertyChanged(StatisPropertyName)
            End Set
        End Property


    End Class

End Namespace
