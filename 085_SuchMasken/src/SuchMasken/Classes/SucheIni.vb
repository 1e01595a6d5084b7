' Reads one user's search-mask settings from a per-user INI file and exposes each setting as a
' read-only Boolean property. The file path joins a base directory, read once from the local
' machine registry and cached in shared state, with the user number as a file extension of at
' least three digits. Each getter names a section through a private enum and passes it to one of
' two helpers. One helper tests whether a column index is flagged for searching; the other reads
' the section's single sorted-column index so the getter can compare it with its own index. No
' values are cached per instance, so every property access reads the file again, and changing
' BenutzerNr sends later reads to another file.
Imports System.Environment
Imports Common.VB.Classes

Namespace SuchMasken.Classes

    ''' <summary>
    ''' Kapselt den Zugriff auf die Such-Ini-Datei eines Benutzers
    ''' </summary>
    Public Class SucheIni
        ' Die gesuchte Chrysant-Benuter-Nr
        Private _BenutzerNr As Integer

        ''' <summary>
        ''' This property can be set after construction. IniFilePath is rebuilt from this value on
        ''' every access, so assigning a new number sends every later Suchen, Sortieren or
        ''' Lagerbestand read to that user's file without any reset step.
        ''' </summary>
        Public Property BenutzerNr() As Integer
            Get
                Return _BenutzerNr
            End Get
            Set(ByVal pintBenutzerNr As Integer)
                _BenutzerNr = pintBenutzerNr
            End Set
        End Property

        ''' <summary>
        ''' Only the number is stored here. The registry and the INI file are first touched when one
        ''' of the properties is read.
        ''' </summary>
        Public Sub New(ByVal pintBenutzerNr As Integer)
            _BenutzerNr = pintBenutzerNr
        End Sub

        ''' <summary>
        ''' This field is shared across all instances, so the registry lookup runs once per process
        ''' rather than once per user object. Nothing means the lookup has not run yet.
        ''' </summary>
        Private Shared _VelvelorPathServer As String
        Private Shared ReadOnly Property VelvelorPathServer As String
            Get
                ' The registry is read only while the cache is still Nothing.
                If IsNothing(_VelvelorPathServer) Then
                    _VelvelorPathServer = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
                    ' A lookup that yields Nothing is turned into an empty string, which marks the
                    ' cache as filled so the lookup is not repeated on every access. IniFilePath
                    ' then starts directly with \Daten\ and has no base directory in front.
                    If IsNothing(_VelvelorPathServer) Then _VelvelorPathServer = ""
                End If

                Return _VelvelorPathServer
            End Get
        End Property

        ' Der Name der ini-Datei
        Public ReadOnly Property IniFilePath() As String
            Get
                ' TrimEnd removes any trailing backslashes so exactly one separator comes before
                ' Daten, and the format 000 pads to at least three digits. With a base of
                ' X:\Basis\ and BenutzerNr 7 the result is X:\Basis\Daten\cdSuche.007, while 1234
                ' gives cdSuche.1234 with no padding.
                Return VelvelorPathServer.TrimEnd("\"c) & "\Daten\cdSuche." & BenutzerNr.ToString("000")
            End Get
        End Property

        ''' <summary>
        ''' These are the five sections of the INI file. The values are used only inside this class,
        ''' and IniSection turns them into the header text that is looked up.
        ''' </summary>
        Private Enum EnumIniSection
            Adressen
            Ansprechpartner
            ArtikelLeistung
            Projekt
            Reparatur
        End Enum

        ''' <summary>
        ''' This property is shared because the mapping depends only on the enum value. The returned
        ''' text is the exact section name read from the file, so renaming an enum member changes
        ''' nothing, but editing a string here changes which section is read.
        ''' </summary>
        Private Shared ReadOnly Property IniSection(ByVal penuIniSection As EnumIniSection) As String
            Get
                Select Case penuIniSection
                    Case EnumIniSection.Adressen
                        Return "Adressen"
                    Case EnumIniSection.Ansprechpartner
                        Return "Ansprechpartner"
                    Case EnumIniSection.ArtikelLeistung
                        ' An enum member name cannot contain spaces or a slash, which is why this
                        ' section text is spelled out instead of taken from ToString.
                        Return "Artikel / Leistung"
                    Case EnumIniSection.Projekt
                        Return "Projekt"
                    Case EnumIniSection.Reparatur
                        Return "Reparatur"
                    Case Else
                        ' This branch is reached only with a value outside the five declared
                        ' members, for example an Integer cast to EnumIniSection. The message
                        ' includes that value.
                        Throw New ArgumentException("penuIniSection = " & penuIniSection.ToString)
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Returns the index of the column a section is sorted by. Each Sortieren property compares
        ''' this result with its own fixed index, so for one section at most one of them is true on
        ''' a given read.
        ''' </summary>
        Private Function SortierteSpalte(ByVal penuIniSection As EnumIniSection) As Integer
            ' The key SuchSort holds one column index for the whole section, unlike the per-column
            ' SuchNr keys read by SpalteSuchen.
            Dim strAuftragsNrSpalte As String = IniFileHelper.ReadFromIni(IniSection(penuIniSection), "SuchSort", "", Me.IniFilePath)

            ' Die Spaltennummer als Integer umwandeln 
            Dim lngAuftragsNrSpalte As Integer
            ' The result of TryParse is ignored. On empty or non-numeric text the variable stays
            ' 0, so such a file reports the column at index 0 as sorted. A value of 3 yields 3,
            ' while a value above the section's highest index, such as 20, makes every Sortieren
            ' property of that section False.
            Int32.TryParse(strAuftragsNrSpalte, lngAuftragsNrSpalte)

            Return lngAuftragsNrSpalte
        End Function

        ''' <summary>
        ''' Answers whether the column at the given index is flagged for searching in the given
        ''' section. Every Suchen property calls this with its own fixed index, and each call reads
        ''' the file anew.
        ''' </summary>
        Private Function SpalteSuchen(ByVal penuIniSection As EnumIniSection, ByVal pintSpaltenIndex As Integer) As Boolean
            ' The key is built from the index with a single space, so index 5 reads the key SuchNr
            ' 5. Adding or moving a column means keeping this index in step with what the file
            ' stores.
            Dim strSuchNr As String = IniFileHelper.ReadFromIni(IniSection(penuIniSection), "SuchNr " & pintSpaltenIndex.ToString, "", Me.IniFilePath)

            ' Two spellings count as enabled: exactly -1, and Wahr in any letter case, such as
            ' WAHR or wahr. Anything else gives False, including 1, True, 0 or an empty value.
            Return String.Equals(strSuchNr, "-1") Or String.Equals(strSuchNr, "Wahr", StringComparison.InvariantCultureIgnoreCase)
        End Function

#Region "Adressen"
        ''' <summary>
        ''' Adressen search flags use indices 0 to 13. Each Adressen Sortieren property below uses
        ''' the same index for the same column, so the two lists line up one to one.
        ''' </summary>
        Public ReadOnly Property AdressenNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 0)
            End Get
        End Property

        Public ReadOnly Property AdressenName1Suchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 1)
            End Get
        End Property

        Public ReadOnly Property AdressenName2Suchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 2)
            End Get
        End Property

        Public ReadOnly Property AdressenName3Suchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 3)
            End Get
        End Property

        Public ReadOnly Property AdressenName4Suchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 4)
            End Get
        End Property

        Public ReadOnly Property AdressenStraßeSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 5)
            End Get
        End Property

        Public ReadOnly Property AdressenPostfachSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 6)
            End Get
        End Property

        Public ReadOnly Property AdressenNKZSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 7)
            End Get
        End Property

        Public ReadOnly Property AdressenPLZSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 8)
            End Get
        End Property

        Public ReadOnly Property AdressenOrtSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 9)
            End Get
        End Property

        Public ReadOnly Property AdressenTelefonSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 10)
            End Get
        End Property

        Public ReadOnly Property AdressenFaxSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 11)
            End Get
        End Property

        Public ReadOnly Property AdressenBrancheSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 12)
            End Get
        End Property

        Public ReadOnly Property AdressenNotizenSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Adressen, 13)
            End Get
        End Property

        ''' <summary>
        ''' Each Adressen Sortieren property reads SuchSort on its own, so a caller that tests all
        ''' fourteen of them reads the file fourteen times.
        ''' </summary>
        Public ReadOnly Property AdressenNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 0
            End Get
        End Property

        Public ReadOnly Property AdressenName1Sortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 1
            End Get
        End Property

        Public ReadOnly Property AdressenName2Sortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 2
            End Get
        End Property

        Public ReadOnly Property AdressenName3Sortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 3
            End Get
        End Property

        Public ReadOnly Property AdressenName4Sortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 4
            End Get
        End Property

        Public ReadOnly Property AdressenStraßeSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 5
            End Get
        End Property

        Public ReadOnly Property AdressenPostfachSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 6
            End Get
        End Property

        Public ReadOnly Property AdressenNKZSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 7
            End Get
        End Property

        Public ReadOnly Property AdressenPLZSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 8
            End Get
        End Property

        Public ReadOnly Property AdressenOrtSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 9
            End Get
        End Property

        Public ReadOnly Property AdressenTelefonSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 10
            End Get
        End Property

        Public ReadOnly Property AdressenFaxSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 11
            End Get
        End Property

        Public ReadOnly Property AdressenBrancheSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 12
            End Get
        End Property

        Public ReadOnly Property AdressenNotizenSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Adressen) = 13
            End Get
        End Property


#End Region

#Region "Ansprechpartner"

        ''' <summary>
        ''' Ansprechpartner uses indices 0 to 9 in both its Suchen and Sortieren properties, so an
        ''' index names the same column in both lists.
        ''' </summary>
        Public ReadOnly Property AnsprechpartnerNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 0)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerKundennrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 1)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerNameSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 2)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerAnredeSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 3)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerAbteilungSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 4)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerTelefonSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 5)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerTelefaxSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 6)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerAutotelSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 7)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerErreichbarSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 8)
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerNotizenSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Ansprechpartner, 9)
            End Get
        End Property

        ''' <summary>
        ''' Index 0 is also the result when SuchSort is missing or not a number, so this property is
        ''' True for a file without a usable sort entry.
        ''' </summary>
        Public ReadOnly Property AnsprechpartnerNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 0
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerKundennrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 1
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerNameSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 2
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerAnredeSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 3
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerAbteilungSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 4
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerTelefonSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 5
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerTelefaxSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 6
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerAutotelSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 7
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerErreichbarSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 8
            End Get
        End Property

        Public ReadOnly Property AnsprechpartnerNotizenSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Ansprechpartner) = 9
            End Get
        End Property


#End Region

#Region "Leistung / Artikel"
        ''' <summary>
        ''' The Artikel / Leistung section has five search flags, at indices 0 to 4. They are read
        ''' from the section whose header contains spaces and a slash.
        ''' </summary>
        Public ReadOnly Property ArtikelLeistungNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.ArtikelLeistung, 0)
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungKurztextSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.ArtikelLeistung, 1)
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungWarengruppeSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.ArtikelLeistung, 2)
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungMatchCodeSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.ArtikelLeistung, 3)
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungEAN_NummerSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.ArtikelLeistung, 4)
            End Get
        End Property

        ''' <summary>
        ''' The sort indices 0 to 4 match the search indices above one to one.
        ''' </summary>
        Public ReadOnly Property ArtikelLeistungNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.ArtikelLeistung) = 0
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungKurztextSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.ArtikelLeistung) = 1
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungWarengruppeSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.ArtikelLeistung) = 2
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungMatchCodeSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.ArtikelLeistung) = 3
            End Get
        End Property

        Public ReadOnly Property ArtikelLeistungEAN_NummerSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.ArtikelLeistung) = 4
            End Get
        End Property

        ''' <summary>
        ''' Unlike the column flags, this setting is stored under its own key, Lagerbestand, and has
        ''' no index.
        ''' </summary>
        Public ReadOnly Property ArtikelLeistungLagerbestandAnzeigen() As Boolean
            Get
                ' Only the exact text 1 counts as True; -1 or Wahr, which SpalteSuchen accepts,
                ' give False here. Comparing with = treats a Nothing result like an empty string,
                ' so that case also gives False.
                Return (IniFileHelper.ReadFromIni(IniSection(EnumIniSection.ArtikelLeistung), "Lagerbestand", "", IniFilePath) = "1")
            End Get
        End Property

#End Region

#Region "Projekt"
        ''' <summary>
        ''' Projekt search flags run from 0 to 11. The sort list below inserts two date columns at 2
        ''' and 3, so the same column has different indices in the two lists.
        ''' </summary>
        Public ReadOnly Property ProjektPrjNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 0)
            End Get
        End Property

        Public ReadOnly Property ProjektPrjSuchbegriffSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 1)
            End Get
        End Property

        Public ReadOnly Property ProjektStatusSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 2)
            End Get
        End Property

        Public ReadOnly Property ProjektHNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 3)
            End Get
        End Property

        Public ReadOnly Property ProjektHName1Suchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 4)
            End Get
        End Property

        Public ReadOnly Property ProjektHName2Suchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 5)
            End Get
        End Property

        Public ReadOnly Property ProjektHPLZSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 6)
            End Get
        End Property


        Public ReadOnly Property ProjektHOrtSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 7)
            End Get
        End Property


        Public ReadOnly Property ProjektBestellzeichenSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 8)
            End Get
        End Property

        Public ReadOnly Property ProjektRechnungsNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 9)
            End Get
        End Property

        Public ReadOnly Property ProjektAngebotssummeSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 10)
            End Get
        End Property

        Public ReadOnly Property ProjektGutschriftNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Projekt, 11)
            End Get
        End Property


        ''' <summary>
        ''' The sort indices differ from the search indices for the same column. For example, Status
        ''' is search index 2 but sort index 4, and HPLZ is 6 against 8, so copying an index from
        ''' one list to the other selects a different column.
        ''' </summary>
        Public ReadOnly Property ProjektPrjNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 0
            End Get
        End Property

        Public ReadOnly Property ProjektPrjSuchbegriffSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 1
            End Get
        End Property

        ''' <summary>
        ''' Indices 2 and 3 belong to the two date columns, which have no search flag in this
        ''' section.
        ''' </summary>
        Public ReadOnly Property ProjektPrjEDatumSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 2
            End Get
        End Property


        Public ReadOnly Property ProjektPrjBDatumSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 3
            End Get
        End Property


        Public ReadOnly Property ProjektStatusSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 4
            End Get
        End Property


        Public ReadOnly Property ProjektHNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 5
            End Get
        End Property

        Public ReadOnly Property ProjektHName1Sortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 6
            End Get
        End Property

        Public ReadOnly Property ProjektHName2Sortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 7
            End Get
        End Property

        Public ReadOnly Property ProjektHPLZSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 8
            End Get
        End Property

        Public ReadOnly Property ProjektHOrtSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 9
            End Get
        End Property

        Public ReadOnly Property ProjektBestellzeichenSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 10
            End Get
        End Property

        Public ReadOnly Property ProjektRechnungsNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 11
            End Get
        End Property

        ''' <summary>
        ''' Index 12 is the highest Projekt sort index. GutschriftNr has a search flag at 11 but no
        ''' sort property, so a SuchSort value of 11 means RechnungsNr here.
        ''' </summary>
        Public ReadOnly Property ProjektAngebotssummeSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Projekt) = 12
            End Get
        End Property

#End Region

#Region "Reparatur"
        ''' <summary>
        ''' Reparatur search flags run from 0 to 11 and, as in Projekt, follow a different numbering
        ''' than the sort list below.
        ''' </summary>
        Public ReadOnly Property ReparaturPrjNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 0)
            End Get
        End Property

        Public ReadOnly Property ReparaturPrjSuchbegriffSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 1)
            End Get
        End Property

        Public ReadOnly Property ReparaturStatusSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 2)
            End Get
        End Property

        Public ReadOnly Property ReparaturHNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 3)
            End Get
        End Property

        Public ReadOnly Property ReparaturHName1Suchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 4)
            End Get
        End Property

        ''' <summary>
        ''' HPLZ is search index 5 here because Reparatur has no HName2 or HOrt search flag, while
        ''' its sort index is 7.
        ''' </summary>
        Public ReadOnly Property ReparaturHPLZSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 5)
            End Get
        End Property


        ''' <summary>
        ''' The columns from here on sit two places higher in the sort list: this one is search
        ''' index 6 but sort index 8.
        ''' </summary>
        Public ReadOnly Property ReparaturAuszuführendeArbeitenSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 6)
            End Get
        End Property
        Public ReadOnly Property ReparaturBestellzeichenSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 7)
            End Get
        End Property

        Public ReadOnly Property ReparaturBemerkungSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 8)
            End Get
        End Property

        Public ReadOnly Property ReparaturRechnungsNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 9)
            End Get
        End Property

        Public ReadOnly Property ReparaturGutschriftNrSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 10)
            End Get
        End Property


        Public ReadOnly Property ReparaturEndwertSuchen() As Boolean
            Get
                Return SpalteSuchen(EnumIniSection.Reparatur, 11)
            End Get
        End Property

        ''' <summary>
        ''' The sort list adds the two date columns at 2 and 3, which moves every later column up by
        ''' two. Status goes from 2 to 4, HName1 from 4 to 6, and Bemerkung from 8 to 10.
        ''' </summary>
        Public ReadOnly Property ReparaturPrjNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 0
            End Get
        End Property

        Public ReadOnly Property ReparaturPrjSuchbegriffSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 1
            End Get
        End Property

        ''' <summary>
        ''' The date columns at 2 and 3 can only be chosen for sorting; there is no matching search
        ''' flag in this section.
        ''' </summary>
        Public ReadOnly Property ReparaturPrjEDatumSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 2
            End Get
        End Property

        Public ReadOnly Property ReparaturPrjBDatumSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 3
            End Get
        End Property

        Public ReadOnly Property ReparaturStatusSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 4
            End Get
        End Property

        Public ReadOnly Property ReparaturHNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 5
            End Get
        End Property

        Public ReadOnly Property ReparaturHName1Sortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 6
            End Get
        End Property

        Public ReadOnly Property ReparaturHPLZSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 7
            End Get
        End Property

        Public ReadOnly Property ReparaturAuszuführendeArbeitenSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 8
            End Get
        End Property

        Public ReadOnly Property ReparaturBestellzeichenSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 9
            End Get
        End Property


        Public ReadOnly Property ReparaturBemerkungSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 10
            End Get
        End Property

        Public ReadOnly Property ReparaturRechnungsNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 11
            End Get
        End Property

        Public ReadOnly Property ReparaturGutschriftNrSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 12
            End Get
        End Property


        ''' <summary>
        ''' Index 13 is the highest Reparatur sort index. A SuchSort value above 13 leaves every
        ''' Reparatur Sortieren property False, and a value that cannot be parsed selects PrjNr at
        ''' 0.
        ''' </summary>
        Public ReadOnly Property ReparaturEndwertSortieren() As Boolean
            Get
                Return SortierteSpalte(EnumIniSection.Reparatur) = 13
            End Get
        End Property


#End Region
    End Class
End Namespace
