' Holds one record of counts, hours, a percentage, three nullable dates and creator and editor
' strings as change-notifying properties on PropertyChangedBase. Each setter stores the new value
' and passes the property's name constant to OnPropertyChanged only when it sees a difference.
' String setters first cut the value to their MaxLen. No property is derived from another, so each
' setter announces only its own name.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
Public Class Arbeitsfortschritt
    Inherits PropertyChangedBase

#Region "Column Name Constants (Public)"
    ''' <summary>
    ''' Only the string properties have a MaxLen; the numbers and dates are stored as given.
    ''' </summary>
    Public Const AnzahlMitarbeiterPropertyName As String = "AnzahlMitarbeiter"
    Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
    Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
    Public Const BearbeitetVonMaxLen As Integer = 100
    Public Const ErstelltAmPropertyName As String = "ErstelltAm"
    Public Const ErstelltVonPropertyName As String = "ErstelltVon"
    Public Const ErstelltVonMaxLen As Integer = 100
    Public Const PosSchluesselPropertyName As String = "PosSchluessel"
    Public Const PosSchluesselMaxLen As Integer = 32
    Public Const PrjNrPropertyName As String = "PrjNr"
    Public Const PrjNrMaxLen As Integer = 8
    Public Const ProzentPropertyName As String = "Prozent"
    Public Const RecordNrPropertyName As String = "RecordNr"
    Public Const ReihenfolgePropertyName As String = "Reihenfolge"
    Public Const StundenPropertyName As String = "Stunden"
    Public Const TagesdatumPropertyName As String = "Tagesdatum"
    Public Const VariantePropertyName As String = "Variante"

#End Region

#Region "Member Variables (Private)"
    Private _AnzahlMitarbeiter As Integer = 0
    ''' <summary>
    ''' The three nullable dates start as Nothing, meaning no date is set.
    ''' </summary>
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
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the value of AnzahlMitarbeiter.
    ''' </summary>
    Public Property AnzahlMitarbeiter As Integer
        Get
            Return _AnzahlMitarbeiter
        End Get
        Set(ByVal value As Integer)

            ' Value and value are the same identifier in Visual Basic, so this compares the
            ' parameter with the field.
            If Not Value = _AnzahlMitarbeiter Then
                _AnzahlMitarbeiter = value
                OnPropertyChanged(AnzahlMitarbeiterPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of BearbeitetAm.
    ''' </summary>
    Public Property BearbeitetAm As Date?
        Get
            Return _BearbeitetAm
        End Get
        Set(ByVal value As Date?)

            ' The lifted = yields Nothing when either side is Nothing, and GetValueOrDefault turns
            ' that into False. Any assignment where either side is Nothing therefore stores and
            ' notifies, even Nothing over Nothing. Only two equal dates stay silent. The nullable
            ' dates ErstelltAm and Tagesdatum use this same rule.
            If Not (Value = _BearbeitetAm).GetValueOrDefault() Then
                _BearbeitetAm = value
                OnPropertyChanged(BearbeitetAmPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of BearbeitetVon.
    ''' </summary>
    Public Property BearbeitetVon As String
        Get
            Return _BearbeitetVon
        End Get
        Set(ByVal value As String)
            ' Keeps at most 100 characters of the editor text; ErstelltVon below uses the same
            ' limit.
            Dim tmp As String = Left(value, BearbeitetVonMaxLen)

            If Not String.Equals(tmp, _BearbeitetVon) Then
                _BearbeitetVon = tmp
                OnPropertyChanged(BearbeitetVonPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of ErstelltAm.
    ''' </summary>
    Public Property ErstelltAm As Date?
        Get
            Return _ErstelltAm
        End Get
        Set(ByVal value As Date?)

            If Not (Value = _ErstelltAm).GetValueOrDefault() Then
                _ErstelltAm = value
                OnPropertyChanged(ErstelltAmPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of ErstelltVon.
    ''' </summary>
    Public Property ErstelltVon As String
        Get
            Return _ErstelltVon
        End Get
        Set(ByVal value As String)
            Dim tmp As String = Left(value, ErstelltVonMaxLen)

            If Not String.Equals(tmp, _ErstelltVon) Then
                _ErstelltVon = tmp
                OnPropertyChanged(ErstelltVonPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of PosSchluessel.
    ''' </summary>
    Public Property PosSchluessel As String
        Get
            Return _PosSchluessel
        End Get
        Set(ByVal value As String)
            ' PosSchluessel keeps 32 characters, so a longer key is stored cut and compared in its
            ' cut form.
            Dim tmp As String = Left(value, PosSchluesselMaxLen)

            If Not String.Equals(tmp, _PosSchluessel) Then
                _PosSchluessel = tmp
                OnPropertyChanged(PosSchluesselPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of PrjNr.
    ''' </summary>
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(ByVal value As String)
            ' PrjNr keeps 8 characters; two inputs that share their first 8 characters count as
            ' the same value.
            Dim tmp As String = Left(value, PrjNrMaxLen)

            If Not String.Equals(tmp, _PrjNr) Then
                _PrjNr = tmp
                OnPropertyChanged(PrjNrPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of Prozent.
    ''' </summary>
    Public Property Prozent As Double
        Get
            Return _Prozent
        End Get
        Set(ByVal value As Double)

            ' Exact Double equality: assigning 12.5 over 12.5 stays silent, but 0.1 + 0.2 over a
            ' stored 0.3 counts as a change because the two differ in the last bit. Stunden below
            ' compares the same way.
            If Not Value = _Prozent Then
                _Prozent = value
                OnPropertyChanged(ProzentPropertyName)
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

            If Not Value = _RecordNr Then
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of Reihenfolge.
    ''' </summary>
    Public Property Reihenfolge As Integer
        Get
            Return _Reihenfolge
        End Get
        Set(ByVal value As Integer)

            If Not Value = _Reihenfolge Then
                _Reihenfolge = value
                OnPropertyChanged(ReihenfolgePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of Stunden.
    ''' </summary>
    Public Property Stunden As Double
        Get
            Return _Stunden
        End Get
        Set(ByVal value As Double)

            If Not Value = _Stunden Then
                _Stunden = value
                OnPropertyChanged(StundenPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of Tagesdatum.
    ''' </summary>
    Public Property Tagesdatum As Date?
        Get
            Return _Tagesdatum
        End Get
        Set(ByVal value As Date?)

            If Not (Value = _Tagesdatum).GetValueOrDefault() Then
                _Tagesdatum = value
                OnPropertyChanged(TagesdatumPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of Variante.
    ''' </summary>
    Public Property Variante As Integer
        Get
            Return _Variante
        End Get
        Set(ByVal value As Integer)

            If Not Value = _Variante Then
                _Variante = value
                OnPropertyChanged(VariantePropertyName)
            End If
        End Set
    End Property
#End Region

End Class
End Namespace
