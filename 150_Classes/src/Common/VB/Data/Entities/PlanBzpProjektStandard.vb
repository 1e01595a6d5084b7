' Holds one record's fields as bindable properties: three text fields, three flags and an integer
' index. Each setter first normalizes its input, cutting text with Left to the matching MaxLen
' constant. It then compares the result with the stored field. Only on a real change does it store
' the value and call the inherited OnPropertyChanged with the matching name constant, so assigning
' an unchanged value raises nothing.
Namespace Common.VB.Data.Entities
Public Class PlanBzpProjektStandard
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' Each MaxLen constant is the cut-off applied in the matching setter. Each PropertyName
    ''' constant is the exact text of its property's name, so renaming a property means updating its
    ''' constant too.
    ''' </summary>
    Public Const BezeichnungMaxLen As Integer = 40
    Public Const BezeichnungPropertyName As String = "Bezeichnung"

    Public Const FixPropertyName As String = "Fix"
    Public Const GültigFahrzeugGerätPropertyName As String = "GültigFahrzeugGerät"
    Public Const GültigMitarbeiterPropertyName As String = "GültigMitarbeiter"

    Public Const KurzBezeichnungMaxLen As Integer = 5
    Public Const KurzBezeichnungPropertyName As String = "KurzBezeichnung"

    Public Const LA_NummerMaxLen As Integer = 4
    Public Const LA_NummerPropertyName As String = "LA_Nummer"

    Public Const StdPrjIndexPropertyName As String = "StdPrjIndex"

    ''' <summary>
    ''' String fields start as empty strings rather than Nothing, so their getters return an empty
    ''' string until first set.
    ''' </summary>
    Private _Bezeichnung As String = ""

    Private _Fix As Boolean = False

    Private _GültigFahrzeugGerät As Boolean = False

    Private _GültigMitarbeiter As Boolean = False

    Private _KurzBezeichnung As String = ""

    Private _LA_Nummer As String = ""

    Private _StdPrjIndex As Integer = 0

    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set
            ' Left keeps at most 40 leading characters and gives an empty string for Nothing, so
            ' this field never holds Nothing or more than 40 characters.
            Dim str As String = Left(Value, BezeichnungMaxLen)
            ' String.Equals compares ordinally and case-sensitively, so a change that only alters
            ' letter case still stores and notifies.
            If String.Equals(str, _Bezeichnung) = False Then
                _Bezeichnung = str
                OnPropertyChanged(BezeichnungPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The brackets let the property be named Fix, which is also the name of a Visual Basic runtime
    ''' function.
    ''' </summary>
    Public Property [Fix] As Boolean
        Get
            Return _Fix
        End Get
        Set
            If Value <> _Fix Then
                _Fix = Value
                OnPropertyChanged(FixPropertyName)
            End If
        End Set
    End Property

    Public Property [GültigFahrzeugGerät] As Boolean
        Get
            Return _GültigFahrzeugGerät
        End Get
        Set
            If Value <> _GültigFahrzeugGerät Then
                _GültigFahrzeugGerät = Value
                OnPropertyChanged(GültigFahrzeugGerätPropertyName)
            End If
        End Set
    End Property

    Public Property [GültigMitarbeiter] As Boolean
        Get
            Return _GültigMitarbeiter
        End Get
        Set
            If Value <> _GültigMitarbeiter Then
                _GültigMitarbeiter = Value
                OnPropertyChanged(GültigMitarbeiterPropertyName)
            End If
        End Set
    End Property

    Public Property KurzBezeichnung As String
        Get
            Return _KurzBezeichnung
        End Get
        Set
            ' Example: assigning "ABCDEFG" stores "ABCDE". A later "ABCDEFGH" also cuts to
            ' "ABCDE", equals the stored value and raises nothing.
            Dim str As String = Left(Value, KurzBezeichnungMaxLen)
            If String.Equals(str, _KurzBezeichnung) = False Then
                _KurzBezeichnung = str
                OnPropertyChanged(KurzBezeichnungPropertyName)
            End If
        End Set
    End Property

    Public Property LA_Nummer As String
        Get
            Return _LA_Nummer
        End Get
        Set
            Dim str As String = Left(Value, LA_NummerMaxLen)
            If String.Equals(str, _LA_Nummer) = False Then
                _LA_Nummer = str
                OnPropertyChanged(LA_NummerPropertyName)
            End If
        End Set
    End Property

    Public Property StdPrjIndex As Integer
        Get
            Return _StdPrjIndex
        End Get
        Set
            If Value <> _StdPrjIndex Then
                _StdPrjIndex = Value
                OnPropertyChanged(StdPrjIndexPropertyName)
            End If
        End Set
    End Property
End Class
End Namespace
