' Holds one project's result figures as a bindable object: actual (Ist_) and planned (Soll_)
' costs, profits, allowances and hours, plus project-level prices, the staff ID and the project
' number. Each stored value sits in a private field; its setter writes the field and raises
' OnPropertyChanged from PropertyChangedBase, but only when the value really changes. Read-only
' totals have no field and are recomputed on every read from the stored values. So that bound
' views refresh them, every setter also raises the names of each total that reads it, directly or
' through another total. The Ist_ and Soll_ groups mirror each other and share only PauschPreis.
Imports System.Data.SqlClient
Imports DRAROTIX_ComCenter.DBOperations

Namespace DataClasses
    Public Class Projektergebnis
        Inherits Common.VB.Classes.PropertyChangedBase

        ''' <summary>
        ''' Each constant holds the same text that the setters pass to OnPropertyChanged as a
        ''' literal. Renaming a property therefore means changing its constant and every literal
        ''' that names it, including those in other properties' setters.
        ''' </summary>
        Public Const AusloesePropertyName As String = "Ausloese"
        Public Const HauptLVWertPropertyName As String = "HauptLVWert"
        Public Const Ist_AusloesePropertyName As String = "Ist_Ausloese"
        Public Const Ist_FremdGemeinkostenPropertyName As String = "Ist_FremdGemeinkosten"
        Public Const Ist_GesamtPreisPropertyName As String = "Ist_GesamtPreis"
        Public Const Ist_GewinnFremdPropertyName As String = "Ist_GewinnFremd"
        Public Const Ist_GewinnGesamtKalkuliertPropertyName As String = "Ist_GewinnGesamtKalkuliert"
        Public Const Ist_GewinnGesamtPropertyName As String = "Ist_GewinnGesamt"
        Public Const Ist_GewinnLohnKalkuliertPropertyName As String = "Ist_GewinnLohnKalkuliert"
        Public Const Ist_GewinnLohnPropertyName As String = "Ist_GewinnLohn"
        Public Const Ist_GewinnMaterialPropertyName As String = "Ist_GewinnMaterial"
        Public Const Ist_KostenFremdPropertyName As String = "Ist_KostenFremd"
        Public Const Ist_KostenGesamtKalkuliertPropertyName As String = "Ist_KostenGesamtKalkuliert"
        Public Const Ist_KostenGesamtPropertyName As String = "Ist_KostenGesamt"
        Public Const Ist_KostenLohnPropertyName As String = "Ist_KostenLohn"
        Public Const Ist_KostenMaterialPropertyName As String = "Ist_KostenMaterial"
        Public Const Ist_LohnGemeinkostenPropertyName As String = "Ist_LohnGemeinkosten"
        Public Const Ist_MaterialGemeinkostenPropertyName As String = "Ist_MaterialGemeinkosten"
        Public Const Ist_PauschGesamtDiffPropertyName As String = "Ist_PauschGesamtDiff"
        Public Const Ist_StdProjektPropertyName As String = "Ist_StdProjekt"
        Public Const Ist_TageProjektPropertyName As String = "Ist_TageProjekt"
        Public Const KalkPreisPropertyName As String = "KalkPreis"
        Public Const LohnanteilPropertyName As String = "Lohnanteil"
        Public Const MitarbeiterPropertyName As String = "Mitarbeiter"
        Public Const NachtragsWertPropertyName As String = "NachtragsWert"
        Public Const PauschPreisPropertyName As String = "PauschPreis"
        Public Const PrjNrPropertyName As String = "PrjNr"
        Public Const Soll_AusloesePropertyName As String = "Soll_Ausloese"
        Public Const Soll_FremdGemeinkostenPropertyName As String = "Soll_FremdGemeinkosten"
        Public Const Soll_GesamtPreisPropertyName As String = "Soll_GesamtPreis"
        Public Const Soll_GewinnFremdPropertyName As String = "Soll_GewinnFremd"
        Public Const Soll_GewinnGesamtKalkuliertPropertyName As String = "Soll_GewinnGesamtKalkuliert"
        Public Const Soll_GewinnGesamtPropertyName As String = "Soll_GewinnGesamt"
        Public Const Soll_GewinnLohnKalkuliertPropertyName As String = "Soll_GewinnLohnKalkuliert"
        Public Const Soll_GewinnLohnPropertyName As String = "Soll_GewinnLohn"
        Public Const Soll_GewinnMaterialPropertyName As String = "Soll_GewinnMaterial"
        Public Const Soll_KostenFremdPropertyName As String = "Soll_KostenFremd"
        Public Const Soll_KostenGesamtKalkuliertPropertyName As String = "Soll_KostenGesamtKalkuliert"
        Public Const Soll_KostenGesamtPropertyName As String = "Soll_KostenGesamt"
        Public Const Soll_KostenLohnPropertyName As String = "Soll_KostenLohn"
        Public Const Soll_KostenMaterialPropertyName As String = "Soll_KostenMaterial"
        Public Const Soll_LohnGemeinkostenPropertyName As String = "Soll_LohnGemeinkosten"
        Public Const Soll_MaterialGemeinkostenPropertyName As String = "Soll_MaterialGemeinkosten"
        Public Const Soll_PauschGesamtDiffPropertyName As String = "Soll_PauschGesamtDiff"
        Public Const Soll_StdProjektPropertyName As String = "Soll_StdProjekt"
        Public Const Soll_TageProjektPropertyName As String = "Soll_TageProjekt"

        ''' <summary>
        ''' Upper length for PrjNr. The PrjNr setter cuts longer input down to this many characters.
        ''' </summary>
        Public Const PrjNrMaxLen As Integer = 8

#Region "Properties"
        ''' <summary>
        ''' Mitarbeiter ID
        ''' </summary>
        Private _Mitarbeiter As Integer = 0

        ''' <summary>
        ''' Mitarbeiter ID
        ''' </summary>
        ''' <returns>_Mitarbeiter</returns>
        Public Property Mitarbeiter() As Integer
            Get
                Return _Mitarbeiter
            End Get
            Set(value As Integer)
                ' The exact-inequality guard suppresses notification when the same value is
                ' written again. Every setter in this class uses the same pattern, so assigning an
                ' unchanged value is a no-op for listeners.
                If value <> _Mitarbeiter Then
                    _Mitarbeiter = value
                    OnPropertyChanged("Mitarbeiter")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Projekt Nummer ID
        ''' </summary>
        Private _PrjNr As String = ""

        ''' <summary>
        '''  Projekt Nummer ID
        ''' </summary>
        ''' <returns>_PrjNr</returns>
        Public Property PrjNr() As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                Const srcFuncName = "PrjNr"

                ' A null input becomes an empty string, so PrjNr is never Nothing. Strings.Left
                ' keeps at most PrjNrMaxLen characters: "1234567890" is stored as "12345678", and
                ' "P42" is stored unchanged.
                Dim validatedValue As String = Strings.Left(If(value, ""), PrjNrMaxLen)

                ' Comparison happens after truncation and is case-sensitive. Writing "123456789"
                ' while "12345678" is stored therefore raises nothing, but "ab" replacing "AB"
                ' counts as a change.
                If Not String.Equals(validatedValue, _PrjNr) Then
                    _PrjNr = validatedValue
                    OnPropertyChanged("PrjNr")
                End If

            End Set
        End Property


        ''' <summary>
        ''' Ausloese fuer Reise nach DB
        ''' </summary>
        Private _Ausloese As Double = 0

        ''' <summary>
        ''' No derived property reads this value, so its setter raises only its own name. The Ist_
        ''' and Soll_ allowances, not this one, feed the total prices.
        ''' </summary>
        Public Property Ausloese() As Double
            Get
                Return _Ausloese
            End Get
            Set(value As Double)
                ' Doubles are compared exactly, so even a tiny rounding difference from a
                ' recalculation counts as a change and raises the event.
                If value <> _Ausloese Then
                    _Ausloese = value
                    OnPropertyChanged("Ausloese")
                End If
            End Set
        End Property

        ''' <summary>
        ''' HauptLVPreis
        ''' </summary>
        Private _HauptLVWert As Double = 0

        ''' <summary>
        ''' HauptLVPreis
        ''' </summary>
        Public Property HauptLVWert() As Double
            Get
                Return _HauptLVWert
            End Get
            Set(value As Double)
                If value <> _HauptLVWert Then
                    _HauptLVWert = value
                    OnPropertyChanged("HauptLVWert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_Ausloese 
        ''' </summary>
        Private _Ist_Ausloese As Double = 0

        ''' <summary>
        ''' Ist_Ausloese 
        ''' </summary>
        Public Property Ist_Ausloese() As Double
            Get
                Return _Ist_Ausloese
            End Get
            Set(value As Double)
                ' Ist_Ausloese is a summand of Ist_GesamtPreis. That total feeds
                ' Ist_PauschGesamtDiff, which feeds Ist_GewinnLohnKalkuliert, which in turn feeds
                ' Ist_GewinnGesamtKalkuliert, so the whole chain is re-announced here.
                If value <> _Ist_Ausloese Then
                    _Ist_Ausloese = value
                    OnPropertyChanged("Ist_Ausloese")
                    OnPropertyChanged("Ist_GesamtPreis")
                    OnPropertyChanged("Ist_PauschGesamtDiff")
                    OnPropertyChanged("Ist_GewinnLohnKalkuliert")
                    OnPropertyChanged("Ist_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_FremdGemeinkosten
        ''' </summary>
        Private _Ist_FremdGemeinkosten As Double = 0

        ''' <summary>
        ''' Ist_FremdGemeinkosten
        ''' </summary>
        Public Property Ist_FremdGemeinkosten() As Double
            Get
                Return _Ist_FremdGemeinkosten
            End Get
            Set(value As Double)
                ' Nothing in the class derives from this value, so only its own name is raised.
                If value <> _Ist_FremdGemeinkosten Then
                    _Ist_FremdGemeinkosten = value
                    OnPropertyChanged("Ist_FremdGemeinkosten")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist Gesamt Preis
        ''' </summary>
        Public ReadOnly Property Ist_GesamtPreis() As Double
            Get
                ' Computed on each read from the stored totals, not from the itemised cost parts.
                ' For example, Ist_KostenGesamt 10000 + Ist_GewinnGesamt 1500 + Ist_Ausloese 500
                ' gives 12000. It has no setter, so it changes only through those three inputs,
                ' whose setters raise its name.
                Return Ist_KostenGesamt + Ist_GewinnGesamt + Ist_Ausloese
            End Get
        End Property

        ''' <summary>
        ''' Ist Gewinn Fremd
        ''' </summary>
        Private _Ist_GewinnFremd As Double = 0

        ''' <summary>
        ''' Ist Gewinn Fremd
        ''' </summary>
        Public Property Ist_GewinnFremd() As Double
            Get
                Return _Ist_GewinnFremd
            End Get
            Set(value As Double)
                ' Profit on third-party work enters only the calculated profit sum.
                ' Ist_GesamtPreis does not read it, so that total is not raised.
                If value <> _Ist_GewinnFremd Then
                    _Ist_GewinnFremd = value
                    OnPropertyChanged("Ist_GewinnFremd")
                    OnPropertyChanged("Ist_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist Gesamtgewinn
        ''' </summary>
        Private _Ist_GewinnGesamt As Double = 0

        ''' <summary>
        ''' Ist Gesamtgewinn
        ''' </summary>
        Public Property Ist_GewinnGesamt() As Double
            Get
                Return _Ist_GewinnGesamt
            End Get
            Set(value As Double)
                ' The stored total profit feeds Ist_GesamtPreis and thereby the flat-price
                ' difference and both calculated profits. It is independent of
                ' Ist_GewinnGesamtKalkuliert, which is summed from the parts, so the two can hold
                ' different numbers.
                If value <> _Ist_GewinnGesamt Then
                    _Ist_GewinnGesamt = value
                    OnPropertyChanged("Ist_GewinnGesamt")
                    OnPropertyChanged("Ist_GesamtPreis")
                    OnPropertyChanged("Ist_PauschGesamtDiff")
                    OnPropertyChanged("Ist_GewinnLohnKalkuliert")
                    OnPropertyChanged("Ist_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_GewinnGesamtKalkuliert
        ''' </summary>
        Public ReadOnly Property Ist_GewinnGesamtKalkuliert() As Double
            Get
                ' Sums the wage profit (already corrected by the flat-price difference), material
                ' profit and third-party profit. For example, Ist_GewinnLohnKalkuliert 2000 +
                ' Ist_GewinnMaterial 800 + Ist_GewinnFremd 300 gives 3100. Nothing reads this
                ' value back, so it does not influence Ist_GesamtPreis.
                Return Ist_GewinnLohnKalkuliert + Ist_GewinnMaterial + Ist_GewinnFremd
            End Get
        End Property

        ''' <summary>
        ''' Ist_GewinnLohn
        ''' </summary>
        Private _Ist_GewinnLohn As Double = 0

        ''' <summary>
        ''' Ist_GewinnLohn
        ''' </summary>
        Public Property Ist_GewinnLohn() As Double
            Get
                Return _Ist_GewinnLohn
            End Get
            Set(value As Double)
                ' Wage profit reaches the totals only through Ist_GewinnLohnKalkuliert, so the
                ' price and difference properties are not raised here.
                If value <> _Ist_GewinnLohn Then
                    _Ist_GewinnLohn = value
                    OnPropertyChanged("Ist_GewinnLohn")
                    OnPropertyChanged("Ist_GewinnLohnKalkuliert")
                    OnPropertyChanged("Ist_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_GewinnLohnKalkuliert
        ''' </summary>
        Public ReadOnly Property Ist_GewinnLohnKalkuliert() As Double
            Get
                ' Wage profit shifted by the flat-price difference. With PauschPreis 12500 and
                ' Ist_GesamtPreis 12000, the difference is 500; with Ist_GewinnLohn 1500 the
                ' result is 2000. When PauschPreis is 0, the difference is 0 and the result equals
                ' Ist_GewinnLohn.
                Return Ist_GewinnLohn + Ist_PauschGesamtDiff
            End Get
        End Property

        ''' <summary>
        ''' Ist_GewinnMaterial
        ''' </summary>
        Private _Ist_GewinnMaterial As Double = 0

        ''' <summary>
        ''' Ist_GewinnMaterial
        ''' </summary>
        Public Property Ist_GewinnMaterial() As Double
            Get
                Return _Ist_GewinnMaterial
            End Get
            Set(value As Double)
                ' Material profit feeds only the calculated profit sum.
                If value <> _Ist_GewinnMaterial Then
                    _Ist_GewinnMaterial = value
                    OnPropertyChanged("Ist_GewinnMaterial")
                    OnPropertyChanged("Ist_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_KostenFremd
        ''' </summary>
        Private _Ist_KostenFremd As Double = 0

        ''' <summary>
        ''' Ist_KostenFremd
        ''' </summary>
        Public Property Ist_KostenFremd() As Double
            Get
                Return _Ist_KostenFremd
            End Get
            Set(value As Double)
                ' Third-party cost feeds only Ist_KostenGesamtKalkuliert. The stored
                ' Ist_KostenGesamt, which drives the price, is not recomputed from the parts, so
                ' changing a part leaves Ist_GesamtPreis unchanged.
                If value <> _Ist_KostenFremd Then
                    _Ist_KostenFremd = value
                    OnPropertyChanged("Ist_KostenFremd")
                    OnPropertyChanged("Ist_KostenGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_KostenGesamt
        ''' </summary>
        Private _Ist_KostenGesamt As Double = 0

        ''' <summary>
        ''' Ist_KostenGesamt
        ''' </summary>
        Public Property Ist_KostenGesamt() As Double
            Get
                Return _Ist_KostenGesamt
            End Get
            Set(value As Double)
                ' The stored cost total is a summand of Ist_GesamtPreis, so the price, the
                ' flat-price difference and both calculated profits depending on it are raised.
                ' Ist_KostenGesamtKalkuliert does not read this field and is not raised.
                If value <> _Ist_KostenGesamt Then
                    _Ist_KostenGesamt = value
                    OnPropertyChanged("Ist_KostenGesamt")
                    OnPropertyChanged("Ist_GesamtPreis")
                    OnPropertyChanged("Ist_PauschGesamtDiff")
                    OnPropertyChanged("Ist_GewinnLohnKalkuliert")
                    OnPropertyChanged("Ist_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_KostenGesamtKalkuliert
        ''' </summary>
        Public ReadOnly Property Ist_KostenGesamtKalkuliert() As Double
            Get
                ' Sum of the three itemised cost parts. For example, 6000 wage + 3000 material +
                ' 1000 third-party gives 10000. It may differ from the separately stored
                ' Ist_KostenGesamt.
                Return Ist_KostenLohn + Ist_KostenMaterial + Ist_KostenFremd
            End Get
        End Property

        ''' <summary>
        ''' Ist_KostenLohn
        ''' </summary>
        Private _Ist_KostenLohn As Double = 0

        ''' <summary>
        ''' Ist_KostenLohn
        ''' </summary>
        Public Property Ist_KostenLohn() As Double
            Get
                Return _Ist_KostenLohn
            End Get
            Set(value As Double)
                ' Wage cost affects only the itemised cost sum.
                If value <> _Ist_KostenLohn Then
                    _Ist_KostenLohn = value
                    OnPropertyChanged("Ist_KostenLohn")
                    OnPropertyChanged("Ist_KostenGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_KostenMaterial
        ''' </summary>
        Private _Ist_KostenMaterial As Double = 0

        ''' <summary>
        ''' Ist_KostenMaterial
        ''' </summary>
        Public Property Ist_KostenMaterial() As Double
            Get
                Return _Ist_KostenMaterial
            End Get
            Set(value As Double)
                ' Material cost affects only the itemised cost sum.
                If value <> _Ist_KostenMaterial Then
                    _Ist_KostenMaterial = value
                    OnPropertyChanged("Ist_KostenMaterial")
                    OnPropertyChanged("Ist_KostenGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_LohnGemeinkosten
        ''' </summary>
        Private _Ist_LohnGemeinkosten As Double = 0

        ''' <summary>
        ''' Ist_LohnGemeinkosten
        ''' </summary>
        Public Property Ist_LohnGemeinkosten() As Double
            Get
                Return _Ist_LohnGemeinkosten
            End Get
            Set(value As Double)
                ' No derived property reads this overhead value, so only its own name is raised.
                If value <> _Ist_LohnGemeinkosten Then
                    _Ist_LohnGemeinkosten = value
                    OnPropertyChanged("Ist_LohnGemeinkosten")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_MaterialGemeinkosten
        ''' </summary>
        Private _Ist_MaterialGemeinkosten As Double = 0

        ''' <summary>
        ''' Ist_MaterialGemeinkosten
        ''' </summary>
        Public Property Ist_MaterialGemeinkosten() As Double
            Get
                Return _Ist_MaterialGemeinkosten
            End Get
            Set(value As Double)
                ' Like the other overhead fields, this value is stored and announced but not used
                ' in any total.
                If value <> _Ist_MaterialGemeinkosten Then
                    _Ist_MaterialGemeinkosten = value
                    OnPropertyChanged("Ist_MaterialGemeinkosten")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_PauschGesamtDiff
        ''' </summary>
        Public ReadOnly Property Ist_PauschGesamtDiff() As Double
            Get
                ' A PauschPreis of exactly 0 is treated as "no flat price". The difference is then
                ' 0 rather than the negative price: with Ist_GesamtPreis 12000, the result is 0,
                ' not -12000.
                If PauschPreis = 0 Then Return 0
                ' Positive when the flat price exceeds the computed actual price, negative when it
                ' falls short. For example, 11000 - 12000 gives -1000, which lowers
                ' Ist_GewinnLohnKalkuliert by 1000.
                Return PauschPreis - Ist_GesamtPreis
            End Get
        End Property


        ''' <summary>
        ''' Ist_StdProjekt 
        ''' </summary>
        Private _Ist_StdProjekt As Double = 0

        ''' <summary>
        ''' Ist_StdProjekt 
        ''' </summary>
        Public Property Ist_StdProjekt() As Double
            Get
                Return _Ist_StdProjekt
            End Get
            Set(value As Double)
                ' Actual hours are stored only; no total reads them.
                If value <> _Ist_StdProjekt Then
                    _Ist_StdProjekt = value
                    OnPropertyChanged("Ist_StdProjekt")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Ist_TageProjekt
        ''' </summary>
        Private _Ist_TageProjekt As Double = 0

        ''' <summary>
        ''' Ist_TageProjekt
        ''' </summary>
        Public Property Ist_TageProjekt() As Double
            Get
                Return _Ist_TageProjekt
            End Get
            Set(value As Double)
                ' Actual days are stored only; no total reads them.
                If value <> _Ist_TageProjekt Then
                    _Ist_TageProjekt = value
                    OnPropertyChanged("Ist_TageProjekt")
                End If
            End Set
        End Property

        ''' <summary>
        ''' KalkPreis
        ''' </summary>
        Private _KalkPreis As Double = 0

        ''' <summary>
        ''' KalkPreis
        ''' </summary>
        Public Property KalkPreis() As Double
            Get
                Return _KalkPreis
            End Get
            Set(value As Double)
                ' KalkPreis is not part of any derived value here, so only its own name is raised.
                If value <> _KalkPreis Then
                    _KalkPreis = value
                    OnPropertyChanged("KalkPreis")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lohnanteil
        ''' </summary>
        Private _Lohnanteil As Double = 0

        ''' <summary>
        ''' Lohnanteil
        ''' </summary>
        Public Property Lohnanteil() As Double
            Get
                Return _Lohnanteil
            End Get
            Set(value As Double)
                ' Lohnanteil is stored only and feeds no computed property.
                If value <> _Lohnanteil Then
                    _Lohnanteil = value
                    OnPropertyChanged("Lohnanteil")
                End If
            End Set
        End Property

        ''' <summary>
        ''' NachtragsWert
        ''' </summary>
        Private _NachtragsWert As Double = 0

        ''' <summary>
        ''' NachtragsWert
        ''' </summary>
        Public Property NachtragsWert() As Double
            Get
                Return _NachtragsWert
            End Get
            Set(value As Double)
                ' NachtragsWert is stored only; it is not added into either total price.
                If value <> _NachtragsWert Then
                    _NachtragsWert = value
                    OnPropertyChanged("NachtragsWert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' PauschPreis
        ''' </summary>
        Private _PauschPreis As Double = 0

        ''' <summary>
        ''' PauschPreis
        ''' </summary>
        Public Property PauschPreis() As Double
            Get
                Return _PauschPreis
            End Get
            Set(value As Double)
                ' PauschPreis is the one input shared by both groups. Both difference properties
                ' read it, and through them both wage and both total calculated profits, so all
                ' six are raised. The GesamtPreis totals do not read it and stay silent.
                If value <> _PauschPreis Then
                    _PauschPreis = value
                    OnPropertyChanged("PauschPreis")
                    OnPropertyChanged("Soll_PauschGesamtDiff")
                    OnPropertyChanged("Ist_PauschGesamtDiff")
                    OnPropertyChanged("Soll_GewinnLohnKalkuliert")
                    OnPropertyChanged("Ist_GewinnLohnKalkuliert")
                    OnPropertyChanged("Soll_GewinnGesamtKalkuliert")
                    OnPropertyChanged("Ist_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property


        ''' <summary>
        ''' Soll_Ausloese 
        ''' </summary>
        Private _Soll_Ausloese As Double = 0

        ''' <summary>
        ''' Soll_Ausloese 
        ''' </summary>
        Public Property Soll_Ausloese() As Double
            Get
                Return _Soll_Ausloese
            End Get
            Set(value As Double)
                ' Mirrors Ist_Ausloese for the planned figures: the allowance feeds
                ' Soll_GesamtPreis and, through it, the difference and both calculated profits.
                If value <> _Soll_Ausloese Then
                    _Soll_Ausloese = value
                    OnPropertyChanged("Soll_Ausloese")
                    OnPropertyChanged("Soll_GesamtPreis")
                    OnPropertyChanged("Soll_PauschGesamtDiff")
                    OnPropertyChanged("Soll_GewinnLohnKalkuliert")
                    OnPropertyChanged("Soll_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_FremdGemeinkosten
        ''' </summary>
        Private _Soll_FremdGemeinkosten As Double = 0

        ''' <summary>
        ''' Soll_FremdGemeinkosten
        ''' </summary>
        Public Property Soll_FremdGemeinkosten() As Double
            Get
                Return _Soll_FremdGemeinkosten
            End Get
            Set(value As Double)
                ' Planned third-party overhead feeds no total, so only its own name is raised.
                If value <> _Soll_FremdGemeinkosten Then
                    _Soll_FremdGemeinkosten = value
                    OnPropertyChanged("Soll_FremdGemeinkosten")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll Gesamt Preis
        ''' </summary>
        Public ReadOnly Property Soll_GesamtPreis() As Double
            Get
                ' Same formula as the actual total, using planned values. For example,
                ' Soll_KostenGesamt 9000 + Soll_GewinnGesamt 1800 + Soll_Ausloese 400 gives 11200.
                Return Soll_KostenGesamt + Soll_GewinnGesamt + Soll_Ausloese
            End Get
        End Property

        ''' <summary>
        ''' Soll Gewinn Fremd
        ''' </summary>
        Private _Soll_GewinnFremd As Double = 0

        ''' <summary>
        ''' Soll Gewinn Fremd
        ''' </summary>
        Public Property Soll_GewinnFremd() As Double
            Get
                Return _Soll_GewinnFremd
            End Get
            Set(value As Double)
                ' Planned third-party profit enters only Soll_GewinnGesamtKalkuliert.
                If value <> _Soll_GewinnFremd Then
                    _Soll_GewinnFremd = value
                    OnPropertyChanged("Soll_GewinnFremd")
                    OnPropertyChanged("Soll_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll Gesamtgewinn
        ''' </summary>
        Private _Soll_GewinnGesamt As Double = 0

        ''' <summary>
        ''' Soll Gesamtgewinn
        ''' </summary>
        Public Property Soll_GewinnGesamt() As Double
            Get
                Return _Soll_GewinnGesamt
            End Get
            Set(value As Double)
                ' The stored planned profit drives Soll_GesamtPreis and so the whole dependent
                ' chain, independent of the calculated profit sum.
                If value <> _Soll_GewinnGesamt Then
                    _Soll_GewinnGesamt = value
                    OnPropertyChanged("Soll_GewinnGesamt")
                    OnPropertyChanged("Soll_GesamtPreis")
                    OnPropertyChanged("Soll_PauschGesamtDiff")
                    OnPropertyChanged("Soll_GewinnLohnKalkuliert")
                    OnPropertyChanged("Soll_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_GewinnGesamtKalkuliert
        ''' </summary>
        Public ReadOnly Property Soll_GewinnGesamtKalkuliert() As Double
            Get
                ' For example, Soll_GewinnLohnKalkuliert 2100 + Soll_GewinnMaterial 700 +
                ' Soll_GewinnFremd 250 gives 3050.
                Return Soll_GewinnLohnKalkuliert + Soll_GewinnMaterial + Soll_GewinnFremd
            End Get
        End Property

        ''' <summary>
        ''' Soll_GewinnLohn
        ''' </summary>
        Private _Soll_GewinnLohn As Double = 0

        ''' <summary>
        ''' Soll_GewinnLohn
        ''' </summary>
        Public Property Soll_GewinnLohn() As Double
            Get
                Return _Soll_GewinnLohn
            End Get
            Set(value As Double)
                ' Planned wage profit reaches the totals only through Soll_GewinnLohnKalkuliert.
                If value <> _Soll_GewinnLohn Then
                    _Soll_GewinnLohn = value
                    OnPropertyChanged("Soll_GewinnLohn")
                    OnPropertyChanged("Soll_GewinnLohnKalkuliert")
                    OnPropertyChanged("Soll_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_GewinnLohnKalkuliert
        ''' </summary>
        Public ReadOnly Property Soll_GewinnLohnKalkuliert() As Double
            Get
                ' With PauschPreis 12500 and Soll_GesamtPreis 11200, the difference is 1300; with
                ' Soll_GewinnLohn 800 the result is 2100. When PauschPreis is 0, it equals
                ' Soll_GewinnLohn.
                Return Soll_GewinnLohn + Soll_PauschGesamtDiff
            End Get
        End Property

        ''' <summary>
        ''' Soll_GewinnMaterial
        ''' </summary>
        Private _Soll_GewinnMaterial As Double = 0

        ''' <summary>
        ''' Soll_GewinnMaterial
        ''' </summary>
        Public Property Soll_GewinnMaterial() As Double
            Get
                Return _Soll_GewinnMaterial
            End Get
            Set(value As Double)
                ' Planned material profit feeds only the calculated profit sum.
                If value <> _Soll_GewinnMaterial Then
                    _Soll_GewinnMaterial = value
                    OnPropertyChanged("Soll_GewinnMaterial")
                    OnPropertyChanged("Soll_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_KostenFremd
        ''' </summary>
        Private _Soll_KostenFremd As Double = 0

        ''' <summary>
        ''' Soll_KostenFremd
        ''' </summary>
        Public Property Soll_KostenFremd() As Double
            Get
                Return _Soll_KostenFremd
            End Get
            Set(value As Double)
                ' Affects only the itemised planned cost sum, not Soll_GesamtPreis, which reads
                ' the stored Soll_KostenGesamt.
                If value <> _Soll_KostenFremd Then
                    _Soll_KostenFremd = value
                    OnPropertyChanged("Soll_KostenFremd")
                    OnPropertyChanged("Soll_KostenGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_KostenGesamt
        ''' </summary>
        Private _Soll_KostenGesamt As Double = 0

        ''' <summary>
        ''' Soll_KostenGesamt
        ''' </summary>
        Public Property Soll_KostenGesamt() As Double
            Get
                Return _Soll_KostenGesamt
            End Get
            Set(value As Double)
                ' Planned cost total feeds Soll_GesamtPreis, the difference and both calculated
                ' profits. It does not feed the itemised sum.
                If value <> _Soll_KostenGesamt Then
                    _Soll_KostenGesamt = value
                    OnPropertyChanged("Soll_KostenGesamt")
                    OnPropertyChanged("Soll_GesamtPreis")
                    OnPropertyChanged("Soll_PauschGesamtDiff")
                    OnPropertyChanged("Soll_GewinnLohnKalkuliert")
                    OnPropertyChanged("Soll_GewinnGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_KostenGesamtKalkuliert
        ''' </summary>
        Public ReadOnly Property Soll_KostenGesamtKalkuliert() As Double
            Get
                ' For example, 5000 wage + 3000 material + 1000 third-party gives 9000. This sum
                ' can differ from the stored Soll_KostenGesamt.
                Return Soll_KostenLohn + Soll_KostenMaterial + Soll_KostenFremd
            End Get
        End Property

        ''' <summary>
        ''' Soll_KostenLohn
        ''' </summary>
        Private _Soll_KostenLohn As Double = 0

        ''' <summary>
        ''' Soll_KostenLohn
        ''' </summary>
        Public Property Soll_KostenLohn() As Double
            Get
                Return _Soll_KostenLohn
            End Get
            Set(value As Double)
                ' Planned wage cost affects only the itemised cost sum.
                If value <> _Soll_KostenLohn Then
                    _Soll_KostenLohn = value
                    OnPropertyChanged("Soll_KostenLohn")
                    OnPropertyChanged("Soll_KostenGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_KostenMaterial
        ''' </summary>
        Private _Soll_KostenMaterial As Double = 0

        ''' <summary>
        ''' Soll_KostenMaterial
        ''' </summary>
        Public Property Soll_KostenMaterial() As Double
            Get
                Return _Soll_KostenMaterial
            End Get
            Set(value As Double)
                ' Planned material cost affects only the itemised cost sum.
                If value <> _Soll_KostenMaterial Then
                    _Soll_KostenMaterial = value
                    OnPropertyChanged("Soll_KostenMaterial")
                    OnPropertyChanged("Soll_KostenGesamtKalkuliert")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_LohnGemeinkosten
        ''' </summary>
        Private _Soll_LohnGemeinkosten As Double = 0

        ''' <summary>
        ''' Soll_LohnGemeinkosten
        ''' </summary>
        Public Property Soll_LohnGemeinkosten() As Double
            Get
                Return _Soll_LohnGemeinkosten
            End Get
            Set(value As Double)
                ' Planned wage overhead is stored only; no total reads it.
                If value <> _Soll_LohnGemeinkosten Then
                    _Soll_LohnGemeinkosten = value
                    OnPropertyChanged("Soll_LohnGemeinkosten")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_MaterialGemeinkosten
        ''' </summary>
        Private _Soll_MaterialGemeinkosten As Double = 0

        ''' <summary>
        ''' Soll_MaterialGemeinkosten
        ''' </summary>
        Public Property Soll_MaterialGemeinkosten() As Double
            Get
                Return _Soll_MaterialGemeinkosten
            End Get
            Set(value As Double)
                ' Planned material overhead is stored only; no total reads it.
                If value <> _Soll_MaterialGemeinkosten Then
                    _Soll_MaterialGemeinkosten = value
                    OnPropertyChanged("Soll_MaterialGemeinkosten")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_PauschGesamtDiff
        ''' </summary>
        Public ReadOnly Property Soll_PauschGesamtDiff() As Double
            Get
                ' As on the actual side, a zero flat price yields 0 instead of a negative
                ' difference. For example, with Soll_GesamtPreis 11200, the result is 0, not
                ' -11200.
                If PauschPreis = 0 Then Return 0
                ' For example, a flat price of 10000 against a planned price of 11200 gives -1200.
                ' This reduces Soll_GewinnLohnKalkuliert.
                Return PauschPreis - Soll_GesamtPreis
            End Get
        End Property

        ''' <summary>
        ''' Soll_StdProjekt
        ''' </summary>
        Private _Soll_StdProjekt As Double = 0

        ''' <summary>
        ''' Soll_StdProjekt
        ''' </summary>
        Public Property Soll_StdProjekt() As Double
            Get
                Return _Soll_StdProjekt
            End Get
            Set(value As Double)
                ' Planned hours are stored only and feed no total.
                If value <> _Soll_StdProjekt Then
                    _Soll_StdProjekt = value
                    OnPropertyChanged("Soll_StdProjekt")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Soll_TageProjekt
        ''' </summary>
        Private _Soll_TageProjekt As Double = 0

        ''' <summary>
        ''' Soll_TageProjekt
        ''' </summary>
        Public Property Soll_TageProjekt() As Double
            Get
                Return _Soll_TageProjekt
            End Get
            Set(value As Double)
                ' Planned days are stored only and feed no total.
                If value <> _Soll_TageProjekt Then
                    _Soll_TageProjekt = value
                    OnPropertyChanged("Soll_TageProjekt")
                End If
            End Set
        End Property

#End Region


    End Class
End Namespace
