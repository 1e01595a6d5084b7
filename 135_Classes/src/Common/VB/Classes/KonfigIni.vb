' Reads and writes program settings stored as INI entries through IniFileHelper, one property per
' section and key, so every get or set goes straight to the file and no values are cached. Most
' properties use the shared konfig.ini, while Allgemein_Nachkommastellen uses a per-company
' konfig###.ini chosen by FirmenNr, which the constructor sets. Both file paths are built from a
' server folder that is read once from the registry and then shared by all instances. Boolean
' settings are stored as "0" for false and as non-zero text for true. The list settings store an
' array as numbered keys in a section of their own.
Imports System.Windows

Namespace Common.VB.Classes
    Public Class KonfigIni

        ''' <summary>
        ''' Cache for the registry value, shared by all instances. Nothing means it has not been
        ''' read yet; an empty string means it was read but not found.
        ''' </summary>
        Private Shared _VelvelorPathServer As String
		Private Shared ReadOnly Property VelvelorPathServer As String
			Get
				' A missing registry value is stored as an empty string so later calls skip the
				' lookup. Because the field is shared and never reset, registry changes after the
				' first read are not seen while the process runs.
				If IsNothing(_VelvelorPathServer) Then
					Dim strVelvelorPathServer As String = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
					_VelvelorPathServer = If(strVelvelorPathServer Is Nothing, "", strVelvelorPathServer)
				End If
				Return _VelvelorPathServer
			End Get
		End Property

		''' <summary>
		''' Per-company file. The number is formatted with at least three digits, so FirmenNr 7
		''' gives ...\Daten\konfig007.ini and 1234 gives konfig1234.ini. TrimEnd strips trailing
		''' backslashes from the server folder so the join does not double the separator.
		''' </summary>
		Private ReadOnly Property KonfigIniFilePath(ByVal pintFirmenNr As Integer) As String
			Get
				Return VelvelorPathServer.TrimEnd("\"c) & "\Daten\konfig" & pintFirmenNr.ToString("000") & ".ini"
			End Get
		End Property

        ''' <summary>
        ''' Shared file for settings not tied to a company. With server folder X:\Srv\ it gives
        ''' X:\Srv\Daten\konfig.ini; with an empty server folder the path is just \Daten\konfig.ini.
        ''' </summary>
        Private ReadOnly Property KonfigIniFilePath As String
            Get
                Return VelvelorPathServer.TrimEnd("\"c) & "\Daten\konfig.ini"
            End Get
        End Property

        ''' <summary>File "konfig.ini", Section "Adressverwaltung", Key "NaechsteNummer"</summary>
        Public Property Adressverwaltung_NaechsteNummer As Boolean
            Get
                ' Any stored text other than exactly "0" counts as true, including "-1", "1" or
                ' any other text. A missing key falls back to "0" and reads as false.
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="Adressverwaltung",
                    pstrSchluessel:="NaechsteNummer",
                    pstrDefaultText:="0",
                    pstrDatei:=KonfigIniFilePath) <> "0"
            End Get
            Set(value As Boolean)
                ' True is written as "-1" here, whereas the Scrolleiste settings write "1". The
                ' getter accepts either, because it only compares against "0".
                IniFileHelper.WriteToIni(
                    pstrApplikation:="Adressverwaltung",
                    pstrSchluessel:="NaechsteNummer",
                    pstrEintrag:=If(value, "-1", "0"),
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>File "konfig###.ini", Section "Allgemein", Key "Nachkommastellen"</summary>
        Public Property Allgemein_Nachkommastellen As Integer
            Get
                ' Returned when the stored text is not a whole number, such as "2,5" or an empty
                ' entry; a stored "3" returns 3.
                Dim defaultValue As Integer = 2
                Dim intTmp As Integer
                ' The company file is chosen by FirmenNr at the moment of the call, so changing
                ' FirmenNr switches the file for all later reads and writes.
                If Integer.TryParse(IniFileHelper.ReadFromIni(
                        pstrApplikation:="Allgemein",
                        pstrSchluessel:="Nachkommastellen",
                        pstrDefaultText:="2",
                        pstrDatei:=KonfigIniFilePath(FirmenNr)), intTmp) = True Then

                    Return intTmp

                Else
                    Return defaultValue
                End If
            End Get
            Set(value As Integer)
                ' Any integer is written unchanged as its ToString text, so negative values are
                ' stored and read back as well.
                IniFileHelper.WriteToIni(
                    pstrApplikation:="Allgemein",
                    pstrSchluessel:="Nachkommastellen",
                    pstrEintrag:=value.ToString(),
                    pstrDatei:=KonfigIniFilePath(FirmenNr))
            End Set
        End Property

        ''' <summary>
        ''' Section Projekt in the shared konfig.ini. True is written as "1", and the getter treats
        ''' anything but "0" as true.
        ''' </summary>
        Public Property Projekt_Scrolleiste As Boolean
            Get
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="Projekt",
                    pstrSchluessel:="Scrolleiste",
                    pstrDefaultText:="0",
                    pstrDatei:=KonfigIniFilePath) <> "0"
            End Get
            Set(value As Boolean)
                IniFileHelper.WriteToIni(
                    pstrApplikation:="Projekt",
                    pstrSchluessel:="Scrolleiste",
                    pstrEintrag:=If(value, "1", "0"),
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        Public Property Reparatur_Scrolleiste As Boolean
            Get
                Return (IniFileHelper.ReadFromIni(
                    pstrApplikation:="Reparatur",
                    pstrSchluessel:="Scrolleiste",
                    pstrDefaultText:="0",
                    pstrDatei:=KonfigIniFilePath) <> "0")
            End Get
            Set(value As Boolean)
                IniFileHelper.WriteToIni(
                    pstrApplikation:="Reparatur",
                    pstrSchluessel:="Scrolleiste",
                    pstrEintrag:=If(value, "1", "0"),
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>File "konfig.ini", Section "Nachka", Key "NachkaAkkordlohn"</summary>
        Public Property Nachka_NachkaAkkordlohn As Boolean
            Get
                Return IniFileHelper.ReadFromIni(
                        pstrApplikation:="Nachka",
                        pstrSchluessel:="NachkaAkkordlohn",
                        pstrDefaultText:="0",
                        pstrDatei:=KonfigIniFilePath) <> "0"
            End Get
            Set(value As Boolean)
                IniFileHelper.WriteToIni(
                        pstrApplikation:="Nachka",
                        pstrSchluessel:="NachkaAkkordlohn",
                        pstrEintrag:=If(value, "-1", "0"),
                        pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>File "konfig.ini", Section "Nachka", Key "NachkaAnzeigeStdNichtRechnen"</summary>
        Public Property Nachka_NachkaAnzeigeStdNichtRechnen As Boolean
            Get
                Return IniFileHelper.ReadFromIni(
                        pstrApplikation:="Nachka",
                        pstrSchluessel:="NachkaAnzeigeStdNichtRechnen",
                        pstrDefaultText:="0",
                        pstrDatei:=KonfigIniFilePath) <> "0"
            End Get
            Set(value As Boolean)
                IniFileHelper.WriteToIni(
                        pstrApplikation:="Nachka",
                        pstrSchluessel:="NachkaAnzeigeStdNichtRechnen",
                        pstrEintrag:=If(value, "1", "0"),
                        pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>File "konfig.ini", Section "Projekt", Key "LeistungAutomatischPrjSpeziefisch"</summary>
        Public Property Projekt_LeistungAutomatischPrjSpeziefisch As Boolean
            Get
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="Projekt",
                    pstrSchluessel:="LeistungAutomatischPrjSpeziefisch",
                    pstrDefaultText:="0",
                    pstrDatei:=KonfigIniFilePath) <> "0"
            End Get
            Set(value As Boolean)
                IniFileHelper.WriteToIni(
                    pstrApplikation:="Projekt",
                    pstrSchluessel:="LeistungAutomatischPrjSpeziefisch",
                    pstrEintrag:=If(value, "-1", "0"),
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

#Region "Einheiten"

        Public Property Einheiten As String()
            Get
                ' Only the section's values are returned, in the dictionary's enumeration order.
                ' The key names are dropped, so reading does not depend on how the keys are named.
                Dim dict As Generic.IDictionary(Of String, String) = IniFileHelper.ReadSection(pstrApplikation:="Einheiten", pstrDatei:=KonfigIniFilePath)
                Return dict.Values.ToArray
            End Get
            Set(value As String())
                ' Each element gets a 1-based key, so {"Stk", "m"} becomes 1=Stk and 2=m. A
                ' Nothing array makes Select throw ArgumentNullException before anything is
                ' written.
                Dim kvpList As Generic.List(Of Generic.KeyValuePair(Of String, String)) =
                value.Select(Function(val, i) New Generic.KeyValuePair(Of String, String)((i + 1).ToString(), val)).ToList
                ' The pairs are copied into a Dictionary because WriteSection takes one. The keys
                ' are unique by construction, so Add cannot throw here.
                Dim items As New Generic.Dictionary(Of String, String)
                kvpList.ForEach(Sub(kvp) items.Add(kvp.Key, kvp.Value))
                IniFileHelper.WriteSection(pstrApplikation:="Einheiten", pdicSections:=items, pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

#End Region

#Region "Anreden"

        Public Property Anreden As String()
            Get
                ' Same numbered-key layout as Einheiten, but in section Anreden.
                Dim dict As Generic.IDictionary(Of String, String) = IniFileHelper.ReadSection(pstrApplikation:="Anreden", pstrDatei:=KonfigIniFilePath)
                Return dict.Values.ToArray
            End Get
            Set(value As String())
                Dim kvpList As Generic.List(Of Generic.KeyValuePair(Of String, String)) =
                value.Select(Function(val, i) New Generic.KeyValuePair(Of String, String)((i + 1).ToString(), val)).ToList
                Dim items As New Generic.Dictionary(Of String, String)
                kvpList.ForEach(Sub(kvp) items.Add(kvp.Key, kvp.Value))
                IniFileHelper.WriteSection(pstrApplikation:="Anreden", pdicSections:=items, pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

#End Region

#Region "Titelbezeichnungen"

        Public Property Titelbezeichnungen As String()
            Get
                ' Same numbered-key layout as Einheiten, but in section Titelbezeichnungen.
                Dim dict As Generic.IDictionary(Of String, String) = IniFileHelper.ReadSection(pstrApplikation:="Titelbezeichnungen", pstrDatei:=KonfigIniFilePath)
                Return dict.Values.ToArray
            End Get
            Set(value As String())
                Dim kvpList As Generic.List(Of Generic.KeyValuePair(Of String, String)) =
                value.Select(Function(val, i) New Generic.KeyValuePair(Of String, String)((i + 1).ToString(), val)).ToList
                Dim items As New Generic.Dictionary(Of String, String)
                kvpList.ForEach(Sub(kvp) items.Add(kvp.Key, kvp.Value))
                IniFileHelper.WriteSection(pstrApplikation:="Titelbezeichnungen", pdicSections:=items, pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

#End Region

#Region "FreieKundenNrSucheAb"

        Public Property FreieKundenNrSucheAb_KundenNr() As String
            Get
                ' A missing key returns an empty string. The value is passed through as text with
                ' no parsing, so callers must interpret the number themselves.
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="KundenNr",
                    pstrDefaultText:="",
                    pstrDatei:=KonfigIniFilePath)
            End Get
            Set(ByVal value As String)
                ' Writes the value exactly as given, into the same section shared by the other
                ' FreieKundenNrSucheAb keys.
                IniFileHelper.WriteToIni(
                     pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="KundenNr",
                    pstrEintrag:=value,
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_LieferantNr() As String
            Get
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="LieferantNr",
                    pstrDefaultText:="",
                    pstrDatei:=KonfigIniFilePath)
            End Get
            Set(ByVal value As String)
                IniFileHelper.WriteToIni(
                     pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="LieferantNr",
                    pstrEintrag:=value,
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_InteressentNr() As String
            Get
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="InteressentNr",
                    pstrDefaultText:="",
                    pstrDatei:=KonfigIniFilePath)
            End Get
            Set(ByVal value As String)
                IniFileHelper.WriteToIni(
                     pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="InteressentNr",
                    pstrEintrag:=value,
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_SonstigeNr() As String
            Get
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="SonstigeNr",
                    pstrDefaultText:="",
                    pstrDatei:=KonfigIniFilePath)
            End Get
            Set(ByVal value As String)
                IniFileHelper.WriteToIni(
                     pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="SonstigeNr",
                    pstrEintrag:=value,
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_ArchitektNr() As String
            Get
                Return IniFileHelper.ReadFromIni(
                    pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="ArchitektNr",
                    pstrDefaultText:="",
                    pstrDatei:=KonfigIniFilePath)
            End Get
            Set(ByVal value As String)
                IniFileHelper.WriteToIni(
                     pstrApplikation:="FreieKundenNrSucheAb",
                    pstrSchluessel:="ArchitektNr",
                    pstrEintrag:=value,
                    pstrDatei:=KonfigIniFilePath)
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Company number that selects konfig###.ini. Of the settings, only
        ''' Allgemein_Nachkommastellen depends on it.
        ''' </summary>
        Private _FirmenNr As Integer

        Public Property FirmenNr() As Integer
            Get
                Return _FirmenNr
            End Get
            Set(ByVal pintFirmenNr As Integer)
                _FirmenNr = pintFirmenNr
            End Set
        End Property

        ''' <summary>
        ''' Only stores the number. No file or registry access happens until a property is used.
        ''' </summary>
        Public Sub New(ByVal pintFirmenNr As Integer)
            _FirmenNr = pintFirmenNr
        End Sub

    End Class

End Namespace
