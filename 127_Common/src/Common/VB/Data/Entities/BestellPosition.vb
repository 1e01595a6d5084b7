' Holds one order position as a bindable object, built the same way: private backing fields,
' setters that notify through the inherited OnPropertyChanged under the matching PropertyName
' constant, and a change check so that only real changes are announced. String setters replace
' Nothing with empty text and cut it to the MaxLen constant before comparing; Langtext is the one
' string with no limit. Numbers and the date are stored without range checks.
Imports Common.VB.Classes
Namespace Common.VB.Data.Entities
    Public Class BestellPosition
        Inherits PropertyChangedBase


        ''' <summary>
        ''' These are the limits for the string setters. PosArt keeps a single character, so
        ''' assigning AB stores A.
        ''' </summary>
        Public Const BestellNrMaxLen As Integer = 8
        ''' <summary>
        ''' The NameOf constants carry the exact property names that are passed to OnPropertyChanged
        ''' and that listeners can compare against.
        ''' </summary>
        Public Const BestellNrPropertyName As String = NameOf(BestellPosition.BestellNr)
        Public Const EinheitMaxLen As Integer = 6
        Public Const EinheitPropertyName As String = NameOf(BestellPosition.Einheit)
        Public Const KurztextMaxLen As Integer = 80
        Public Const KurztextPropertyName As String = NameOf(BestellPosition.Kurztext)
        Public Const LangtextPropertyName As String = NameOf(BestellPosition.Langtext)
        Public Const LieferDatumPropertyName As String = NameOf(BestellPosition.LieferDatum)
        Public Const MengePropertyName As String = NameOf(BestellPosition.Menge)
        Public Const NrMaxLen As Integer = 20
        Public Const NrPropertyName As String = NameOf(BestellPosition.Nr)
        Public Const PosArtMaxLen As Integer = 1
        Public Const PosArtPropertyName As String = NameOf(BestellPosition.PosArt)
        Public Const PosNrPropertyName As String = NameOf(BestellPosition.PosNr)
        Public Const PreiseinheitPropertyName As String = NameOf(BestellPosition.Preiseinheit)
        Public Const RecordNrPropertyName As String = NameOf(BestellPosition.RecordNr)

        Private _BestellNr As String = ""
        Private _Einheit As String = ""
        Private _Kurztext As String = ""

        ''' <summary>
        ''' Langtext has no MaxLen constant and its setter does not shorten, so it can hold text of
        ''' any length.
        ''' </summary>
        Private _Langtext As String = ""

        Private _LieferDatum As Date? = Nothing
        Private _Menge As Double = 0
        Private _Nr As String = ""
        Private _PosArt As String = ""
        Private _PosNr As Integer = 0
        ''' <summary>
        ''' Preiseinheit starts at 1, the other numbers at 0 and the strings as empty text. None of
        ''' these initial values raises a notification.
        ''' </summary>
        Private _Preiseinheit As Integer = 1
        Private _RecordNr As Integer = 0

        Public Property BestellNr() As String
            Get
                Return _BestellNr
            End Get
            Set(ByVal value As String)
                ' Nothing becomes empty text, then Left keeps 8 characters, so 123456789 is stored
                ' as 12345678. Because the cut comes first, a second value that shares those 8
                ' characters raises nothing.
                Dim myString As String = Left(If(value, ""), BestellPosition.BestellNrMaxLen)
                ' The comparison is ordinal, so a change of letter case alone is notified.
                If Not String.Equals(myString, Me._BestellNr) Then
                    Me._BestellNr = myString
                    Me.OnPropertyChanged(BestellPosition.BestellNrPropertyName)
                End If
            End Set
        End Property


        Public Property Einheit() As String
            Get
                Return _Einheit
            End Get
            Set(ByVal value As String)
                Dim myString As String = Left(If(value, ""), BestellPosition.EinheitMaxLen)
                If Not String.Equals(myString, Me._Einheit) Then
                    Me._Einheit = myString
                    Me.OnPropertyChanged(BestellPosition.EinheitPropertyName)
                End If
            End Set
        End Property

        Public Property Kurztext() As String
            Get
                Return _Kurztext
            End Get
            Set(ByVal value As String)
                Dim myString As String = Left(If(value, ""), BestellPosition.KurztextMaxLen)
                If Not String.Equals(myString, Me._Kurztext) Then
                    Me._Kurztext = myString
                    Me.OnPropertyChanged(BestellPosition.KurztextPropertyName)
                End If
            End Set
        End Property

        Public Property Langtext() As String
            Get
                Return _Langtext
            End Get
            Set(ByVal value As String)
                ' Only Nothing is replaced here. The text is stored whole, and the ordinal
                ' comparison covers its full length.
                Dim myString As String = If(value, "")
                If Not String.Equals(myString, Me._Langtext) Then
                    Me._Langtext = myString
                    Me.OnPropertyChanged(BestellPosition.LangtextPropertyName)
                End If
            End Set
        End Property

        Public Property LieferDatum() As Date?
            Get
                Return _LieferDatum
            End Get
            Set(ByVal value As Date?)
                ' If either side is Nothing, the lifted comparison yields Nothing, which If does
                ' not treat as true. Any assignment involving Nothing therefore stores and
                ' notifies, even Nothing onto Nothing; only equal non-Nothing dates return early.
                If value = Me._LieferDatum Then Return

                Me._LieferDatum = value
                Me.OnPropertyChanged(BestellPosition.LieferDatumPropertyName)
            End Set
        End Property

        Public Property Menge() As Double
            Get
                Return _Menge
            End Get
            Set(ByVal value As Double)
                ' This is an exact Double comparison without tolerance. NaN never equals itself,
                ' so repeated NaN writes notify each time.
                If value <> Me._Menge Then
                    Me._Menge = value
                    Me.OnPropertyChanged(BestellPosition.MengePropertyName)
                End If
            End Set
        End Property

        Public Property Nr() As String
            Get
                Return _Nr
            End Get
            Set(ByVal value As String)
                Dim myString As String = Left(If(value, ""), BestellPosition.NrMaxLen)
                If Not String.Equals(myString, Me._Nr) Then
                    Me._Nr = myString
                    Me.OnPropertyChanged(BestellPosition.NrPropertyName)
                End If
            End Set
        End Property

        Public Property PosArt() As String
            Get
                Return _PosArt
            End Get
            Set(ByVal value As String)
                ' With a limit of 1, only the first character counts, so changing B to BX leaves B
                ' stored and raises nothing.
                Dim myString As String = Left(If(value, ""), BestellPosition.PosArtMaxLen)
                If Not String.Equals(myString, Me._PosArt) Then
                    Me._PosArt = myString
                    Me.OnPropertyChanged(BestellPosition.PosArtPropertyName)
                End If
            End Set
        End Property


        Public Property PosNr() As Integer
            Get
                Return _PosNr
            End Get
            Set(ByVal value As Integer)
                If value <> Me._PosNr Then
                    Me._PosNr = value
                    Me.OnPropertyChanged(BestellPosition.PosNrPropertyName)
                End If
            End Set
        End Property

        Public Property Preiseinheit() As Integer
            Get
                Return _Preiseinheit
            End Get
            Set(ByVal value As Integer)
                ' There is no range check, so 0 or negative values are stored as given.
                If value <> Me._Preiseinheit Then
                    Me._Preiseinheit = value
                    Me.OnPropertyChanged(BestellPosition.PreiseinheitPropertyName)
                End If
            End Set
        End Property

        Public Property RecordNr() As Integer
            Get
                Return _RecordNr
            End Get
            Set(ByVal value As Integer)
                ' This setter uses the same guard as the other numeric setters, so assigning the
                ' current value raises no notification.
                If value <> Me._RecordNr Then
                    Me._RecordNr = value
                    Me.OnPropertyChanged(BestellPosition.RecordNrPropertyName)
                End If
            End Set
        End Property

    End Class
End Namespace
