' Bindable invoice record: every property except RecordNr compares the new value with the stored
' one and returns early when equal. Otherwise it stores the value and calls OnPropertyChanged from
' PropertyChangedBase, passing the matching name constant. Strings start as "", numbers as 0 and
' Datum as Nothing, so a fresh instance has no Nothing strings. The repository in this namespace
' fills these properties from data reader columns and reads them back into SQL parameters.
Imports Common.VB.Classes

Namespace DataClasses
Public Class RechausRechnungen
  Inherits PropertyChangedBase

  ''' <summary>
  ''' These constants are the names sent with each change notification, so listeners can compare
  ''' against them instead of literals; renaming a property means changing its constant as well.
  ''' </summary>
  Public Const DatumPropertyName As String = "Datum"
  Public Const KundennrPropertyName As String = "Kundennr"
  Public Const KundenNamePropertyName As String = "KundenName"
  Public Const KundenOrtPropertyName As String = "KundenOrt"
  Public Const RechAdrPropertyName As String = "RechAdr"
  Public Const RepPrjPropertyName As String = "RepPrj"
  Public Const RepPrjNrPropertyName As String = "RepPrjNr"
  Public Const RechnungsNrPropertyName As String = "RechnungsNr"
  Public Const RechnungsartPropertyName As String = "Rechnungsart"
  Public Const NettobetragPropertyName As String = "Nettobetrag"
  Public Const MWStPropertyName As String = "MWSt"
  Public Const LoeschMarkerPropertyName As String = "LoeschMarker"

  ''' <summary>
  ''' RecordNr is the only property here whose setter raises no change notification, so a bound view
  ''' will not refresh when it is reassigned.
  ''' </summary>
  Private _RecordNr As Integer = 0

  Public Property RecordNr As Integer
    Get
      Return _RecordNr
    End Get
    Set(value As Integer)
      _RecordNr = value
    End Set
  End Property

  Private _Datum As Nullable(Of Date) = Nothing

  Public Property Datum As Nullable(Of Date)
    Get
      Return _Datum
    End Get
    Set(value As Nullable(Of Date))
      ' Comparing two Nullable(Of Date) values with = yields Nothing when either side is Nothing,
      ' and If treats that as False. The early return therefore happens only when both hold the
      ' same date; any assignment to or from Nothing stores the value and raises the event.
      If _Datum = value Then Return
      _Datum = value
      OnPropertyChanged(DatumPropertyName)
    End Set
  End Property

  Private _Kundennr As String = ""

  Public Property Kundennr() As String
    Get
      Return _Kundennr
    End Get
    Set
      ' VB string = treats Nothing and "" as equal, so assigning Nothing while the field holds ""
      ' returns early and leaves "" in place without a notification; the same applies to every
      ' string property below.
      If _Kundennr = value Then Return
      _Kundennr = value
      OnPropertyChanged(KundennrPropertyName)
    End Set
  End Property

  Private _KundenName As String = ""

  Public Property KundenName() As String
    Get
      Return _KundenName
    End Get
    Set
      If _KundenName = value Then Return
      _KundenName = value
      OnPropertyChanged(KundenNamePropertyName)
    End Set
  End Property

  Private _KundenOrt As String = ""

  Public Property KundenOrt() As String
    Get
      Return _KundenOrt
    End Get
    Set
      If _KundenOrt = value Then Return
      _KundenOrt = value
      OnPropertyChanged(KundenOrtPropertyName)
    End Set
  End Property

  Private _RechAdr As String = ""

  Public Property RechAdr() As String
    Get
      Return _RechAdr
    End Get
    Set
      If _RechAdr = value Then Return
      _RechAdr = value
      OnPropertyChanged(RechAdrPropertyName)
    End Set
  End Property

  Private _RepPrj As String = ""

  Public Property RepPrj() As String
    Get
      Return _RepPrj
    End Get
    Set
      If _RepPrj = value Then Return
      _RepPrj = value
      OnPropertyChanged(RepPrjPropertyName)
    End Set
  End Property

  Private _RepPrjNr As String = ""

  Public Property RepPrjNr() As String
    Get
      Return _RepPrjNr
    End Get
    Set
      If _RepPrjNr = value Then Return
      _RepPrjNr = value
      OnPropertyChanged(RepPrjNrPropertyName)
    End Set
  End Property

  Private _RechnungsNr As String = ""

  Public Property RechnungsNr() As String
    Get
      Return _RechnungsNr
    End Get
    Set
      If _RechnungsNr = value Then Return
      _RechnungsNr = value
      OnPropertyChanged(RechnungsNrPropertyName)
    End Set
  End Property

  Private _Rechnungsart As String = ""

  Public Property Rechnungsart() As String
    Get
      Return _Rechnungsart
    End Get
    Set
      If _Rechnungsart = value Then Return
      _Rechnungsart = value
      OnPropertyChanged(RechnungsartPropertyName)
    End Set
  End Property

  Private _Nettobetrag As Double = 0

  Public Property Nettobetrag() As Double
    Get
      Return _Nettobetrag
    End Get
    Set
      ' Double equality is exact, so a value that differs only in a late decimal place, e.g. 100.0
      ' versus 100.00000001, counts as a change and raises the event.
      If _Nettobetrag = value Then Return
      _Nettobetrag = value
      OnPropertyChanged(NettobetragPropertyName)
    End Set
  End Property

  Private _MWSt As Double = 0

  Public Property MWSt() As Double
    Get
      Return _MWSt
    End Get
    Set
      If _MWSt = value Then Return
      _MWSt = value
      OnPropertyChanged(MWStPropertyName)
    End Set
  End Property

  ''' <summary>
  ''' LoeschMarker is an Integer defaulting to 0 and follows the same compare, store and notify
  ''' pattern as the other properties.
  ''' </summary>
  Private _LoeschMarker As Integer = 0

  Public Property LoeschMarker() As Integer
    Get
      Return _LoeschMarker
    End Get
    Set
      If _LoeschMarker = value Then Return
      _LoeschMarker = value
      OnPropertyChanged(LoeschMarkerPropertyName)
    End Set
  End Property
End Class

End Namespace
