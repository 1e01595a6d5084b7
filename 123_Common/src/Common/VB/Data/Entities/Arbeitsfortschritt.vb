' Holds thirteen values of one record, exposed as properties that report changes through the
' inherited OnPropertyChanged. Each setter stores a new value and raises the notification only
' when the value differs from the one already held. String setters first turn Nothing into an
' empty string and cut the text to a fixed maximum length. Nullable date setters treat any
' comparison involving Nothing as a change. Assigning the current value again does nothing, so
' listeners are not told about writes that leave the data unchanged.
Namespace Common.VB.Data.Entities

    Public Class Arbeitsfortschritt
        Inherits Common.VB.Classes.PropertyChangedBase

        ''' <summary>
        ''' Each setter passes its matching constant to OnPropertyChanged, so subscribers can
        ''' compare the event's property name against these constants instead of repeating literal
        ''' strings.
        ''' </summary>
        Public Const AnzahlMitarbeiterPropertyName As String = "AnzahlMitarbeiter"
        Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
        ''' <summary>
        ''' The MaxLen constants limit the string setters: longer input is shortened with Left
        ''' before the comparison, so it is stored in cut form and no error is raised.
        ''' </summary>
        Public Const BearbeitetVonMaxLen As Integer = 100
        Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
        Public Const ErstelltAmPropertyName As String = "ErstelltAm"
        Public Const ErstelltVonMaxLen As Integer = 100
        Public Const ErstelltVonPropertyName As String = "ErstelltVon"
        Public Const PosSchluesselMaxLen As Integer = 32
        Public Const PosSchluesselPropertyName As String = "PosSchluessel"
        Public Const PrjNrMaxLen As Integer = 8
        Public Const PrjNrPropertyName As String = "PrjNr"
        Public Const ProzentPropertyName As String = "Prozent"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const ReihenfolgePropertyName As String = "Reihenfolge"
        Public Const StundenPropertyName As String = "Stunden"
        Public Const TagesdatumPropertyName As String = "Tagesdatum"
        Public Const VariantePropertyName As String = "Variante"

        ''' <summary>
        ''' The initial values are 0, empty string and Nothing, so a new instance reads as empty
        ''' without any setter having run or any notification having been raised.
        ''' </summary>
        Private _AnzahlMitarbeiter As Integer = 0
        Private _BearbeitetAm As Date? = Nothing
        Private _BearbeitetVon As String = ""
        Private _ErstelltAm As Date? = Nothing
        Private _ErstelltVon As String = ""
        Private _PosSchluessel As String = ""
        Private _PrjNr As String = ""
        Private _Prozent As Double = 0
        Private _RecordNr As Integer = 0
        Private _Reihenfolge As Integer = 0
        Private _Stunden As Double = 0
        Private _Tagesdatum As Date? = Nothing
        Private _Variante As Integer = 0


        Public Property AnzahlMitarbeiter As Integer
            Get
                Return _AnzahlMitarbeiter
            End Get
            Set
                ' Integer setters follow this pattern: compare, store, notify. Writing 3 over 3
                ' leaves the field alone and raises nothing.
                If Not Value = _AnzahlMitarbeiter Then
                    _AnzahlMitarbeiter = Value
                    OnPropertyChanged(AnzahlMitarbeiterPropertyName)
                End If
            End Set
        End Property

        Public Property BearbeitetAm As Date?
            Get
                Return _BearbeitetAm
            End Get
            Set
                ' The lifted = returns Nothing when either side is Nothing, and GetValueOrDefault
                ' turns that into False. Any assignment where the old or new value is Nothing is
                ' therefore stored and notified, while two equal dates are skipped.
                If Not (Value = _BearbeitetAm).GetValueOrDefault() Then
                    _BearbeitetAm = Value
                    OnPropertyChanged(BearbeitetAmPropertyName)
                End If
            End Set
        End Property

        Public Property BearbeitetVon As String
            Get
                Return _BearbeitetVon
            End Get
            Set
                ' If(Value, "") makes a Nothing input an empty string before cutting, so the field
                ' never holds Nothing.
                Dim NewVal As String = Left(If(Value, ""), BearbeitetVonMaxLen)
                ' String.Equals is ordinal and case-sensitive, so changing "abc" to "ABC" counts
                ' as a change and raises the notification.
                If Not String.Equals(NewVal, _BearbeitetVon) Then
                    _BearbeitetVon = NewVal
                    OnPropertyChanged(BearbeitetVonPropertyName)
                End If
            End Set
        End Property

        Public Property ErstelltAm As Date?
            Get
                Return _ErstelltAm
            End Get
            Set
                If Not (Value = _ErstelltAm).GetValueOrDefault() Then
                    _ErstelltAm = Value
                    OnPropertyChanged(ErstelltAmPropertyName)
                End If
            End Set
        End Property

        Public Property ErstelltVon As String
            Get
                Return _ErstelltVon
            End Get
            Set
                Dim NewVal As String = Left(If(Value, ""), ErstelltVonMaxLen)
                If Not String.Equals(NewVal, _ErstelltVon) Then
                    _ErstelltVon = NewVal
                    OnPropertyChanged(ErstelltVonPropertyName)
                End If
            End Set
        End Property

        Public Property PosSchluessel As String
            Get
                Return _PosSchluessel
            End Get
            Set
                Dim NewVal As String = Left(If(Value, ""), PosSchluesselMaxLen)
                If Not String.Equals(NewVal, _PosSchluessel) Then
                    _PosSchluessel = NewVal
                    OnPropertyChanged(PosSchluesselPropertyName)
                End If
            End Set
        End Property

        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set
                ' With a limit of 8, "1234567890" is stored as "12345678". A later assignment of
                ' "12345678X" is cut to the same text and raises nothing.
                Dim NewVal As String = Left(If(Value, ""), PrjNrMaxLen)
                If Not String.Equals(NewVal, _PrjNr) Then
                    _PrjNr = NewVal
                    OnPropertyChanged(PrjNrPropertyName)
                End If
            End Set
        End Property

        Public Property Prozent As Double
            Get
                Return _Prozent
            End Get
            Set
                ' Doubles are compared exactly, so 0.1 + 0.2 assigned over a stored 0.3 differs in
                ' the last bit and still raises the notification.
                If Not Value = _Prozent Then
                    _Prozent = Value
                    OnPropertyChanged(ProzentPropertyName)
                End If
            End Set
        End Property

        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set
                If Not Value = _RecordNr Then
                    _RecordNr = Value
                    OnPropertyChanged(RecordNrPropertyName)
                End If
            End Set
        End Property

        Public Property Reihenfolge As Integer
            Get
                Return _Reihenfolge
            End Get
            Set
                If Not Value = _Reihenfolge Then
                    _Reihenfolge = Value
                    OnPropertyChanged(ReihenfolgePropertyName)
                End If
            End Set
        End Property

        Public Property Stunden As Double
            Get
                Return _Stunden
            End Get
            Set
                If Not Value = _Stunden Then
                    _Stunden = Value
                    OnPropertyChanged(StundenPropertyName)
                End If
            End Set
        End Property

        Public Property Tagesdatum As Date?
            Get
                Return _Tagesdatum
            End Get
            Set
                ' The same Nothing handling as BearbeitetAm applies: clearing a set date, or
                ' setting one that was Nothing, always notifies.
                If Not (Value = _Tagesdatum).GetValueOrDefault() Then
                    _Tagesdatum = Value
                    OnPropertyChanged(TagesdatumPropertyName)
                End If
            End Set
        End Property

        Public Property Variante As Integer
            Get
                Return _Variante
            End Get
            Set
                ' The comparison is made before the field is written, so OnPropertyChanged always
                ' sees the new value when it reads the property.
                If Not Value = _Variante Then
                    _Variante = Value
                    OnPropertyChanged(VariantePropertyName)
                End If
            End Set
        End Property

    End Class

End Namespace
