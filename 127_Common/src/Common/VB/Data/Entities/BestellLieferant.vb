' Holds one supplier row of an order position as a bindable object. Each property keeps a private
' backing field and, through the inherited OnPropertyChanged, announces a change under the name
' stored in its matching PropertyName constant. Every setter first compares the incoming value
' with the stored one and notifies only when they differ. String setters turn Nothing into empty
' text and cut it to the matching MaxLen constant before comparing, so a stored string never
' exceeds that length. Numbers, flags and the date are stored without checks.
Imports Common.VB.Classes
Namespace Common.VB.Data.Entities
    Public Class BestellLieferant
        Inherits PropertyChangedBase


        ''' <summary>
        ''' NameOf yields each property name as a compile-time constant, so these strings match the
        ''' property names exactly and follow them on a rename. Listeners can compare an incoming
        ''' property name against them instead of against a literal.
        ''' </summary>
        Public Const AngefragtPropertyName As String = NameOf(BestellLieferant.Angefragt)
        Public Const BestellPosNrPropertyName As String = NameOf(BestellLieferant.BestellPosNr)
        Public Const BestelltPropertyName As String = NameOf(BestellLieferant.Bestellt)
        Public Const BevorzugtPropertyName As String = NameOf(BestellLieferant.Bevorzugt)
        ''' <summary>
        ''' These length limits are used by the string setters. Input longer than a limit is
        ''' shortened to it and is never rejected.
        ''' </summary>
        Public Const LieferantNameMaxLen As Integer = 50
        Public Const LieferantNamePropertyName As String = NameOf(BestellLieferant.LieferantName)
        Public Const LieferantNrMaxLen As Integer = 7
        Public Const LieferantNrPropertyName As String = NameOf(BestellLieferant.LieferantNr)
        Public Const LieferDatumPropertyName As String = NameOf(BestellLieferant.LieferDatum)
        Public Const LieferNrMaxLen As Integer = 20
        Public Const LieferNrPropertyName As String = NameOf(BestellLieferant.LieferNr)
        Public Const MengePropertyName As String = NameOf(BestellLieferant.Menge)
        Public Const PosNrPropertyName As String = NameOf(BestellLieferant.PosNr)
        Public Const PreiseinheitPropertyName As String = NameOf(BestellLieferant.Preiseinheit)
        Public Const PreisProEinheitPropertyName As String = NameOf(BestellLieferant.PreisProEinheit)
        Public Const RecordNrPropertyName As String = NameOf(BestellLieferant.RecordNr)
        Public Const TeilmengenPropertyName As String = NameOf(BestellLieferant.Teilmengen)

        ''' <summary>
        ''' These are the initial values of a new instance, set without any change notification.
        ''' Strings start as empty text rather than Nothing, which matches what the setters store
        ''' for Nothing. Preiseinheit starts at 1, while the other numbers start at 0.
        ''' </summary>
        Private _Angefragt As Boolean = False
        Private _BestellPosNr As Integer = 0
        Private _Bestellt As Boolean = False
        Private _Bevorzugt As Boolean = False
        Private _LieferantName As String = ""
        Private _LieferantNr As String = ""
        Private _LieferDatum As Date? = Nothing
        Private _LieferNr As String = ""
        Private _Menge As Double = 0
        Private _PosNr As Integer = 0
        Private _Preiseinheit As Integer = 1
        Private _PreisProEinheit As Double = 0
        Private _RecordNr As Integer = 0
        Private _Teilmengen As Boolean = False

        Public Property BestellPosNr() As Integer
            Get
                Return _BestellPosNr
            End Get
            Set(ByVal value As Integer)
                ' The numeric and Boolean setters share this guard. Assigning the value already
                ' held changes nothing and raises no notification, so repeated writes from a
                ' binding fire no events.
                If value <> Me._BestellPosNr Then
                    Me._BestellPosNr = value
                    Me.OnPropertyChanged(BestellLieferant.BestellPosNrPropertyName)
                End If
            End Set
        End Property


        Public Property Bestellt() As Boolean
            Get
                Return _Bestellt
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._Bestellt Then
                    Me._Bestellt = value
                    Me.OnPropertyChanged(BestellLieferant.BestelltPropertyName)
                End If
            End Set
        End Property

        Public Property Angefragt() As Boolean
            Get
                Return _Angefragt
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._Angefragt Then
                    Me._Angefragt = value
                    Me.OnPropertyChanged(BestellLieferant.AngefragtPropertyName)
                End If
            End Set
        End Property

        Public Property Bevorzugt() As Boolean
            Get
                Return _Bevorzugt
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._Bevorzugt Then
                    Me._Bevorzugt = value
                    Me.OnPropertyChanged(BestellLieferant.BevorzugtPropertyName)
                End If
            End Set
        End Property

        Public Property LieferantName() As String
            Get
                Return _LieferantName
            End Get
            Set(ByVal value As String)
                ' Nothing becomes empty text, then Left keeps at most 50 characters, so a
                ' 60-character name is stored as its first 50. The comparison happens after the
                ' cut, so writing a different 60-character name that shares those first 50
                ' characters raises nothing.
                Dim myString As String = Left(If(value, ""), BestellLieferant.LieferantNameMaxLen)
                ' String.Equals compares ordinally, so a change in letter case alone, such as from
                ' abc to ABC, counts as a change and is notified.
                If Not String.Equals(myString, Me._LieferantName) Then
                    Me._LieferantName = myString
                    Me.OnPropertyChanged(BestellLieferant.LieferantNamePropertyName)
                End If
            End Set
        End Property

        Public Property LieferantNr() As String
            Get
                Return _LieferantNr
            End Get
            Set(ByVal value As String)
                ' This setter follows the same pattern with a limit of 7. Setting 12345678 stores
                ' 1234567. Setting Nothing when the field is already empty raises nothing, because
                ' both sides are empty text.
                Dim myString As String = Left(If(value, ""), BestellLieferant.LieferantNrMaxLen)
                If Not String.Equals(myString, Me._LieferantNr) Then
                    Me._LieferantNr = myString
                    Me.OnPropertyChanged(BestellLieferant.LieferantNrPropertyName)
                End If
            End Set
        End Property

        Public Property LieferDatum() As Date?
            Get
                Return _LieferDatum
            End Get
            Set(ByVal value As Date?)
                ' The lifted = on Date? yields Nothing when either side is Nothing, and If treats
                ' that as not true. Only two equal non-Nothing dates return early here. Any
                ' assignment where the new or the stored value is Nothing stores and notifies,
                ' including Nothing onto Nothing.
                If value = Me._LieferDatum Then Return

                Me._LieferDatum = value
                Me.OnPropertyChanged(BestellLieferant.LieferDatumPropertyName)
            End Set
        End Property

        Public Property LieferNr() As String
            Get
                Return _LieferNr
            End Get
            Set(ByVal value As String)
                Dim myString As String = Left(If(value, ""), BestellLieferant.LieferNrMaxLen)
                If Not String.Equals(myString, Me._LieferNr) Then
                    Me._LieferNr = myString
                    Me.OnPropertyChanged(BestellLieferant.LieferNrPropertyName)
                End If
            End Set
        End Property

        Public Property Menge() As Double
            Get
                Return _Menge
            End Get
            Set(ByVal value As Double)
                ' This is a plain Double comparison with no tolerance, so 1.0 and 1.0000000001
                ' differ and notify. NaN never equals itself, so assigning NaN notifies on every
                ' write.
                If value <> Me._Menge Then
                    Me._Menge = value
                    Me.OnPropertyChanged(BestellLieferant.MengePropertyName)
                End If
            End Set
        End Property

        Public Property Teilmengen() As Boolean
            Get
                Return _Teilmengen
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._Teilmengen Then
                    Me._Teilmengen = value
                    Me.OnPropertyChanged(BestellLieferant.TeilmengenPropertyName)
                End If
            End Set
        End Property

        ''' <summary>
        ''' PosNr and BestellPosNr are separate fields with separate notifications, and setting one
        ''' never changes the other.
        ''' </summary>
        Public Property PosNr() As Integer
            Get
                Return _PosNr
            End Get
            Set(ByVal value As Integer)
                If value <> Me._PosNr Then
                    Me._PosNr = value
                    Me.OnPropertyChanged(BestellLieferant.PosNrPropertyName)
                End If
            End Set
        End Property

        Public Property Preiseinheit() As Integer
            Get
                Return _Preiseinheit
            End Get
            Set(ByVal value As Integer)
                ' There is no range check, so 0 or a negative value is stored as given, even
                ' though a new instance starts at 1.
                If value <> Me._Preiseinheit Then
                    Me._Preiseinheit = value
                    Me.OnPropertyChanged(BestellLieferant.PreiseinheitPropertyName)
                End If
            End Set
        End Property

        Public Property PreisProEinheit() As Double
            Get
                Return _PreisProEinheit
            End Get
            Set(ByVal value As Double)
                If value <> Me._PreisProEinheit Then
                    Me._PreisProEinheit = value
                    Me.OnPropertyChanged(BestellLieferant.PreisProEinheitPropertyName)
                End If
            End Set
        End Property

        Public Property RecordNr() As Integer
            Get
                Return _RecordNr
            End Get
            Set(ByVal value As Integer)
                ' RecordNr uses the same guard. Nothing here checks that it is positive or unique,
                ' so the 0 of a new instance is a valid stored value.
                If value <> Me._RecordNr Then
                    Me._RecordNr = value
                    Me.OnPropertyChanged(BestellLieferant.RecordNrPropertyName)
                End If
            End Set
        End Property

    End Class
End Namespace
