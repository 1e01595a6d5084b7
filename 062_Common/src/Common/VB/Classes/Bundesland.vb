' Maps the numeric values of the German federal states to their German display names, and lists
' the states that belong to a country code. An instance holds one chosen state in a backing field.
' Its read-only name property calls the shared lookup, so the name always follows the current enum
' value. The shared members work without an instance.
Namespace Common.VB.Classes

'Bundesländer Enum
'-----------------
Public Class Bundesland

    ''' <summary>
    ''' The states run from 1 to 16 without gaps and in alphabetical order. GetBundeslandEnums
    ''' selects exactly that range, so a member added outside 1..16 would not be listed for "D".
    ''' </summary>
    Public Enum EnumBundesland
        ''' <summary>
        ''' Value 0 is the default of the backing field, so a new instance starts with no state and
        ''' an empty name.
        ''' </summary>
        KeinBundesland = 0
        BadenWuerttemberg = 1
        Bayern = 2
        Berlin = 3
        Brandenburg = 4
        Bremen = 5
        Hamburg = 6
        Hessen = 7
        MecklenburgVorpommern = 8
        Niedersachsen = 9
        NordrheinWestfalen = 10
        RheinlandPfalz = 11
        Saarland = 12
        Sachsen = 13
        SachsenAnhalt = 14
        SchleswigHolstein = 15
        Thueringen = 16
    End Enum

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Holds 0 (KeinBundesland) until the setter assigns a state.
    ''' </summary>
    Private _BundeslandEnum As Bundesland.EnumBundesland


    '-----------------------------
    'Public auslesbare Properties
    '-----------------------------
    Public ReadOnly Property BundeslandBezeichnung() As String
        Get
            ' The name is computed on every read and is not cached.
            Return GetBundeslandBezeichnung(Me.BundeslandEnum)
        End Get
    End Property


    '-----------------------------------
    'Public les- und schreibbare Property
    '-----------------------------------
    Public Property BundeslandEnum() As Bundesland.EnumBundesland
        Get
            Return _BundeslandEnum
        End Get
        Set(ByVal value As Bundesland.EnumBundesland)
            _BundeslandEnum = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the German name, with umlauts and hyphens, through a Select over every state.
    ''' KeinBundesland and any undefined integer cast to the enum match no Case, so they return an
    ''' empty string; for example, CType(17, EnumBundesland) gives "".
    ''' </summary>
    Public Shared Function GetBundeslandBezeichnung(ByVal penuBundesland As Bundesland.EnumBundesland) As String
        Dim strBez As String = ""

        Select Case penuBundesland
            Case Bundesland.EnumBundesland.BadenWuerttemberg
                strBez = "Baden-Württemberg"
            Case Bundesland.EnumBundesland.Bayern
                strBez = "Bayern"
            Case Bundesland.EnumBundesland.Berlin
                strBez = "Berlin"
            Case Bundesland.EnumBundesland.Brandenburg
                strBez = "Brandenburg"
            Case Bundesland.EnumBundesland.Bremen
                strBez = "Bremen"
            Case Bundesland.EnumBundesland.Hamburg
                strBez = "Hamburg"
            Case Bundesland.EnumBundesland.Hessen
                strBez = "Hessen"
            Case Bundesland.EnumBundesland.MecklenburgVorpommern
                strBez = "Mecklenburg-Vorpommern"
            Case Bundesland.EnumBundesland.Niedersachsen
                strBez = "Niedersachsen"
            Case Bundesland.EnumBundesland.NordrheinWestfalen
                strBez = "Nordrhein-Westfalen"
            Case Bundesland.EnumBundesland.RheinlandPfalz
                strBez = "Rheinland-Pfalz"
            Case Bundesland.EnumBundesland.Saarland
                strBez = "Saarland"
            Case Bundesland.EnumBundesland.Sachsen
                strBez = "Sachsen"
            Case Bundesland.EnumBundesland.SachsenAnhalt
                strBez = "Sachsen-Anhalt"
            Case Bundesland.EnumBundesland.SchleswigHolstein
                strBez = "Schleswig-Holstein"
            Case Bundesland.EnumBundesland.Thueringen
                strBez = "Thüringen"
        End Select

        Return strBez
    End Function

    ''' <summary>
    ''' A null, empty or whitespace code is treated as "D", and the code is trimmed and upper-cased,
    ''' so " d " also matches. "D" returns the 16 states in enum order. "L" and every other code
    ''' return an empty array, never Nothing.
    ''' </summary>
    Public Shared Function GetBundeslandEnums(ByVal pstrNKZ As String) As Bundesland.EnumBundesland()
        Dim strNKZ = pstrNKZ
        If String.IsNullOrWhiteSpace(strNKZ) Then strNKZ = "D"
        Select Case strNKZ.ToUpper().Trim()
            Case "D"
                ' GetValues also yields KeinBundesland, and the Where filter drops it by keeping
                ' only the values from BadenWuerttemberg through Thueringen.
                Return [Enum].GetValues(GetType(EnumBundesland)).OfType(Of EnumBundesland)() _
                    .Where(Function(enu) enu >= EnumBundesland.BadenWuerttemberg And enu <= EnumBundesland.Thueringen).ToArray()
            Case "L"
                Return New EnumBundesland() {}
        End Select
        Return New EnumBundesland() {}
    End Function

End Class

End Namespace
