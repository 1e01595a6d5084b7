' Holds one progress entry as an object that announces its own changes. Each setter stores a value
' and calls the inherited OnPropertyChanged only when the new value differs from the stored one.
' String properties are cut to their MaxLen with Left, which also turns Nothing into an empty
' string. Numeric properties compare with =, and the three nullable date properties use VB's
' lifted = operator. No property depends on another, so each setter announces only its own name.
Namespace Common.VB.Data.Entities

    Public Class Arbeitsfortschritt
        Inherits Classes.PropertyChangedBase

    ''' <summary>
    ''' Each PropertyName constant is the name passed to OnPropertyChanged by the matching setter,
    ''' and each MaxLen constant is the cut-off that setter applies. Properties without a MaxLen are
    ''' numbers or dates.
    ''' </summary>
    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Const PrjNrMaxLen As Integer = 8

    Public Const AnzahlMitarbeiterPropertyName As String = "AnzahlMitarbeiter"
    Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
    Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
    Public Const BearbeitetVonMaxLen As Integer = 100
    Public Const ErstelltAmPropertyName As String = "ErstelltAm"
    Public Const ErstelltVonPropertyName As String = "ErstelltVon"
    Public Const ErstelltVonMaxLen As Integer = 100
    Public Const ProzentPropertyName As String = "Prozent"
    Public Const PosSchluesselPropertyName As String = "PosSchluessel"
    Public Const PosSchluesselMaxLen As Integer = 32
    Public Const ReihenfolgePropertyName As String = "Reihenfolge"
    Public Const StundenPropertyName As String = "Stunden"
    Public Const TagesdatumPropertyName As String = "Tagesdatum"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const VariantePropertyName As String = "Variante"

    ''' <summary>
    ''' String fields start empty and stay non-null, because every string setter passes through
    ''' Left.
    ''' </summary>
    Private _PrjNr As String = ""

        Private _AnzahlMitarbeiter As Integer = 0
        ''' <summary>
        ''' Dates start as Nothing instead of a default Date, so an unset date can be told apart
        ''' from any real one.
        ''' </summary>
        Private _BearbeitetAm As Date? = Nothing
        Private _BearbeitetVon As String = ""
        Private _ErstelltAm As Date? = Nothing
        Private _ErstelltVon As String = ""
        Private _Prozent As Double = 0
        Private _PosSchluessel As String = ""
        Private _Reihenfolge As Integer = 0
        Private _Stunden As Double = 0
        Private _Tagesdatum As Date? = Nothing
        Private _RecordNr As Integer = 0
        Private _Variante As Integer = 0

        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                ' With a limit of 8, "123456789" is stored as "12345678". Cutting first lets a
                ' longer input that matches the stored prefix return without notifying.
                Value = Left(value, Arbeitsfortschritt.PrjNrMaxLen)
                If String.Equals(value, _PrjNr) Then
                    Return
                End If
                _PrjNr = value
                OnPropertyChanged(PrjNrPropertyName)
            End Set
        End Property


        Public Property AnzahlMitarbeiter As Integer
            Get
                Return _AnzahlMitarbeiter
            End Get
            Set(value As Integer)
                ' Integers compare exactly, and there is no range check, so zero and negative
                ' counts are stored as given.
                If value = _AnzahlMitarbeiter Then
                    Return
                End If
                _AnzahlMitarbeiter = value
                OnPropertyChanged(AnzahlMitarbeiterPropertyName)
            End Set
        End Property

        Public Property BearbeitetAm As Date?
            Get
                Return _BearbeitetAm
            End Get
            Set(value As Date?)
                ' With Date?, = yields Nothing when either side is Nothing, and If treats that as
                ' False. So assigning Nothing, or switching between Nothing and a date, always
                ' stores the value and notifies; only two equal dates return early.
                If value = _BearbeitetAm Then
                    Return
                End If
                _BearbeitetAm = value
                OnPropertyChanged(BearbeitetAmPropertyName)
            End Set
        End Property

        Public Property BearbeitetVon As String
            Get
                Return _BearbeitetVon
            End Get
            Set(value As String)
                Value = Left(value, Arbeitsfortschritt.BearbeitetVonMaxLen)
                If String.Equals(value, _BearbeitetVon) Then
                    Return
                End If
                _BearbeitetVon = value
                OnPropertyChanged(BearbeitetVonPropertyName)
            End Set
        End Property

        Public Property ErstelltAm As Date?
            Get
                Return _ErstelltAm
            End Get
            Set(value As Date?)
                ' ErstelltAm uses the same lifted comparison as BearbeitetAm, so any assignment
                ' involving Nothing raises the notification.
                If value = _ErstelltAm Then
                    Return
                End If
                _ErstelltAm = value
                OnPropertyChanged(ErstelltAmPropertyName)
            End Set
        End Property

        Public Property ErstelltVon As String
            Get
                Return _ErstelltVon
            End Get
            Set(value As String)
                ' ErstelltVon keeps at most 100 characters, and Nothing is stored as an empty
                ' string.
                Value = Left(value, Arbeitsfortschritt.ErstelltVonMaxLen)
                If String.Equals(value, _ErstelltVon) Then
                    Return
                End If
                _ErstelltVon = value
                OnPropertyChanged(ErstelltVonPropertyName)
            End Set
        End Property

        Public Property PosSchluessel As String
            Get
                Return _PosSchluessel
            End Get
            Set(value As String)
                ' PosSchluessel keeps at most 32 characters, so two keys that differ only after
                ' position 32 are stored as the same text, and the second assignment returns
                ' early.
                Value = Left(value, Arbeitsfortschritt.PosSchluesselMaxLen)
                If String.Equals(value, _PosSchluessel) Then
                    Return
                End If
                _PosSchluessel = value
                OnPropertyChanged(PosSchluesselPropertyName)
            End Set
        End Property

        Public Property Prozent As Double
            Get
                Return _Prozent
            End Get
            Set(value As Double)
                ' Double values compare exactly. 0.1 + 0.2 and 0.3 count as different and notify,
                ' and NaN never equals itself, so assigning NaN always notifies.
                If value = _Prozent Then
                    Return
                End If
                _Prozent = value
                OnPropertyChanged(ProzentPropertyName)
            End Set
        End Property

        Public Property Reihenfolge As Integer
            Get
                Return _Reihenfolge
            End Get
            Set(value As Integer)
                If value = _Reihenfolge Then
                    Return
                End If
                _Reihenfolge = value
                OnPropertyChanged(ReihenfolgePropertyName)
            End Set
        End Property

        Public Property Stunden As Double
            Get
                Return _Stunden
            End Get
            Set(value As Double)
                ' Stunden uses the same exact Double comparison as Prozent.
                If value = _Stunden Then
                    Return
                End If
                _Stunden = value
                OnPropertyChanged(StundenPropertyName)
            End Set
        End Property

        Public Property Tagesdatum As Date?
            Get
                Return _Tagesdatum
            End Get
            Set(value As Date?)
                ' Tagesdatum also uses the lifted =, so setting it to Nothing always raises a
                ' notification, even when it is already Nothing.
                If value = _Tagesdatum Then
                    Return
                End If
                _Tagesdatum = value
                OnPropertyChanged(TagesdatumPropertyName)
            End Set
        End Property


        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                If value = _RecordNr Then
                    Return
                End If
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End Set
        End Property

        Public Property Variante As Integer
            Get
                Return _Variante
            End Get
            Set(value As Integer)
                ' Variante has no range check, so any integer is stored.
                If value = _Variante Then
                    Return
                End If
                _Variante = value
                OnPropertyChanged(VariantePropertyName)
            End Set
        End Property


    End Class

End Namespace
