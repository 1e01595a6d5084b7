' Maps typed properties onto keys of INI files under a server folder taken from the registry value
' Velvelor in the 32-bit view of HKLM\Software\Calvario\Pfade. Booleans are stored as text and
' read back by comparing with "0". Lists are stored as sections with numbered keys. Integers fall
' back to a default when the stored text does not parse. Getters that take FirmenNr use the
' numbered company file built by the second KonfigIniFilePath overload; all other members use
' konfig.ini.
Option Strict On
Option Explicit On
Option Infer Off

Namespace Common.Classes
    ''' <summary>
    ''' Reads and writes company settings in INI files under the Velvelor path from the registry.
    ''' Each property access goes to the file, and nothing is cached. Shared settings live in
    ''' konfig.ini. Getters that pass FirmenNr read the company's own file.
    ''' </summary>
    Public Class KonfigIni


        ''' <summary>
        ''' Any stored text other than exactly "0" reads as True, so "false", "no" or " 0" all give
        ''' True. The setter writes "-1", the integer value of a VB True.
        ''' </summary>
        Public Property Adressverwaltung_NaechsteNummer() As Boolean
            Get
                '0 = False; Alle anderen Werte = True (d. h. eigentlich nicht 0)
                Return (IniFileHelper.ReadFromIni("Adressverwaltung", "NaechsteNummer", _
                    "0", KonfigIniFilePath) <> "0")
            End Get
            Set(ByVal value As Boolean)
                IniFileHelper.WriteToIni( _
                    "Adressverwaltung", "NaechsteNummer", _
                    If(value = True, "-1", "0"), KonfigIniFilePath)
                    '0 = False; Alle anderen Werte = True (d. h. eigentlich nicht 0)
            End Set
        End Property

        ''' <summary>
        ''' The default text "2" is passed for a missing key, and text that Int32.TryParse rejects,
        ''' such as "2.5" or "zwei", also yields 2. Negative numbers parse and are returned
        ''' unchanged.
        ''' </summary>
        Public Property Allgemein_Nachkommastellen() As Integer
            Get
                Dim intWert As Integer
                Dim strR As String = IniFileHelper.ReadFromIni("Allgemein", "Nachkommastellen", "2", KonfigIniFilePath(FirmenNr))
                If Int32.TryParse(strR, intWert) = False Then
                    intWert = 2
                End If
                Return intWert
            End Get
            Set(value As Integer)
                IniFileHelper.WriteToIni("Allgemein", "Nachkommastellen", value.ToString, KonfigIniFilePath(FirmenNr))
            End Set
        End Property

        ''' <summary>
        ''' The getter drops the section's keys and returns only the values, in the order
        ''' ReadSection's dictionary enumerates them.
        ''' </summary>
        Public Property Anreden() As String()
            Get
                Dim dic As Dictionary(Of String, String) = IniFileHelper.ReadSection("Anreden", KonfigIniFilePath)
                Return dic.Values.ToArray
            End Get
            Set(ByVal value As String())
                Dim dic As New Dictionary(Of String, String)
                ' Keys are 1-based positions as text, so {"Herr","Frau"} becomes 1=Herr and
                ' 2=Frau. Because keys come from indices, equal entries never collide in dic.Add.
                Dim lst As List(Of KeyValuePair(Of String, String)) = value.Select(Function(val As String, i As Integer) New KeyValuePair(Of String, String)((i + 1).ToString, val)).ToList
                lst.ForEach(Sub(kvp As KeyValuePair(Of String, String)) dic.Add(kvp.Key, kvp.Value))
                IniFileHelper.WriteSection("Anreden", dic, KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>
        ''' Uses the same numbered-key layout as Anreden, in section Einheiten of the shared file.
        ''' </summary>
        Public Property Einheiten() As String()
            Get
                Dim dic As Dictionary(Of String, String) = IniFileHelper.ReadSection("Einheiten", KonfigIniFilePath)
                Return dic.Values.ToArray
            End Get
            Set(ByVal value As String())
                Dim dic As New Dictionary(Of String, String)
                Dim lst As List(Of KeyValuePair(Of String, String)) = value.Select(Function(val As String, i As Integer) New KeyValuePair(Of String, String)((i + 1).ToString, val)).ToList
                lst.ForEach(Sub(kvp As KeyValuePair(Of String, String)) dic.Add(kvp.Key, kvp.Value))
                IniFileHelper.WriteSection("Einheiten", dic, KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>
        ''' The constructor sets this value. Because file paths are rebuilt on every access,
        ''' changing it later sends the next company-specific read to another file at once.
        ''' </summary>
        Private _FirmenNr As Integer
        Public Property FirmenNr As Integer
            Get
                Return _FirmenNr
            End Get
            Set(value As Integer)
                _FirmenNr = value
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_ArchitektNr() As String
            Get
                Return IniFileHelper.ReadFromIni("FreieKundenNrSucheAb", "ArchitektNr", "", KonfigIniFilePath(FirmenNr))
            End Get
            Set(value As String)
                IniFileHelper.WriteToIni("FreieKundenNrSucheAb", "ArchitektNr", value, KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_InteressentNr() As String
            Get
                Return IniFileHelper.ReadFromIni("FreieKundenNrSucheAb", "InteressentNr", "", KonfigIniFilePath(FirmenNr))
            End Get
            Set(value As String)
                IniFileHelper.WriteToIni("FreieKundenNrSucheAb", "InteressentNr", value, KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_KundenNr() As String
            Get
                Return IniFileHelper.ReadFromIni("FreieKundenNrSucheAb", "KundenNr", "", KonfigIniFilePath(FirmenNr))
            End Get
            Set(value As String)
                IniFileHelper.WriteToIni("FreieKundenNrSucheAb", "KundenNr", value, KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_LieferantNr() As String
            Get
                Return IniFileHelper.ReadFromIni("FreieKundenNrSucheAb", "LieferantNr", "", KonfigIniFilePath(FirmenNr))
            End Get
            Set(value As String)
                IniFileHelper.WriteToIni("FreieKundenNrSucheAb", "LieferantNr", value, KonfigIniFilePath)
            End Set
        End Property

        Public Property FreieKundenNrSucheAb_SonstigeNr() As String
            Get
                Return IniFileHelper.ReadFromIni("FreieKundenNrSucheAb", "SonstigeNr", "", KonfigIniFilePath(FirmenNr))
            End Get
            Set(value As String)
                IniFileHelper.WriteToIni("FreieKundenNrSucheAb", "SonstigeNr", value, KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>
        ''' The trailing backslash is trimmed first, so "C:\Velvelor\" and "C:\Velvelor" both give
        ''' "C:\Velvelor\Daten\konfig.ini". With no registry value the result is
        ''' "\Daten\konfig.ini".
        ''' </summary>
        Private ReadOnly Property KonfigIniFilePath() As String
            Get
                Return VelvelorPathServer.TrimEnd("\"c) & "\Daten\konfig.ini"
            End Get
        End Property

        ''' <summary>
        ''' The company number is padded to at least three digits: 7 gives konfig007.ini, 42 gives
        ''' konfig042.ini and 1234 gives konfig1234.ini.
        ''' </summary>
        Private ReadOnly Property KonfigIniFilePath(pintFirmenNr As Integer) As String
            Get
                Return VelvelorPathServer.TrimEnd("\"c) & "\Daten\konfig" & pintFirmenNr.ToString("000") & ".ini"
            End Get
        End Property

        ''' <summary>
        ''' Uses the same "-1"/"0" encoding as Adressverwaltung_NaechsteNummer, in section Nachka of
        ''' the shared file.
        ''' </summary>
        Public Property Nachka_NachkaAkkordlohn() As Boolean
            Get
                '0 = False; Alle anderen Werte = True (d. h. eigentlich nicht 0)
                Return (IniFileHelper.ReadFromIni("Nachka", "NachkaAkkordlohn", "0", KonfigIniFilePath) <> "0")
            End Get
            Set(ByVal value As Boolean)
                IniFileHelper.WriteToIni( _
                    "Nachka", "NachkaAkkordlohn", _
                    If(value = True, "-1", "0"), KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>
        ''' True is written as "1" rather than "-1" here. The getter accepts either, because it only
        ''' checks for "0".
        ''' </summary>
        Public Property Nachka_NachkaAnzeigeStdNichtRechnen() As Boolean
            Get
                Return (IniFileHelper.ReadFromIni("Nachka", "NachkaAnzeigeStdNichtRechnen", "0", KonfigIniFilePath) <> "0")
            End Get
            Set(ByVal value As Boolean)
                IniFileHelper.WriteToIni( _
                    "Nachka", "NachkaAnzeigeStdNichtRechnen", _
                    If(value = True, "1", "0"), KonfigIniFilePath)
            End Set
        End Property

        Public Property Projekt_LeistungAutomatischPrjSpeziefisch() As Boolean
            Get
                '0 = False; Alle anderen Werte = True (d. h. eigentlich nicht 0)
                Return (IniFileHelper.ReadFromIni("Projekt", "LeistungAutomatischPrjSpeziefisch", _
                    "0", KonfigIniFilePath) <> "0")
            End Get
            Set(ByVal value As Boolean)
                IniFileHelper.WriteToIni( _
                    "Projekt", "LeistungAutomatischPrjSpeziefisch", _
                    If(value = True, "-1", "0"), KonfigIniFilePath)
                '0 = False; Alle anderen Werte = True (d. h. eigentlich nicht 0)
            End Set
        End Property

        ''' <summary>
        ''' Projekt and Reparatur keep separate Scrolleiste keys in their own sections, and both use
        ''' the "1"/"0" encoding.
        ''' </summary>
        Public Property Projekt_Scrolleiste() As Boolean
            Get
                Return (IniFileHelper.ReadFromIni("Projekt", "Scrolleiste", "0", KonfigIniFilePath) <> "0")
            End Get
            Set(ByVal value As Boolean)
                IniFileHelper.WriteToIni( _
                    "Projekt", "Scrolleiste", _
                    If(value = True, "1", "0"), KonfigIniFilePath)
            End Set
        End Property

        Public Property Reparatur_Scrolleiste() As Boolean
            Get
                Return (IniFileHelper.ReadFromIni("Reparatur", "Scrolleiste", "0", KonfigIniFilePath) <> "0")
            End Get
            Set(ByVal value As Boolean)
                IniFileHelper.WriteToIni( _
                    "Reparatur", "Scrolleiste", _
                    If(value = True, "1", "0"), KonfigIniFilePath)
            End Set
        End Property

        Public Property Titelbezeichnungen() As String()
            Get
                Dim dic As Dictionary(Of String, String) = IniFileHelper.ReadSection("Titelbezeichnungen", KonfigIniFilePath)
                Return dic.Values.ToArray
            End Get
            Set(ByVal value As String())
                Dim dic As New Dictionary(Of String, String)
                ' Array position 0 is stored under key "1", as in Anreden.
                Dim lst As List(Of KeyValuePair(Of String, String)) = value.Select(Function(val As String, i As Integer) New KeyValuePair(Of String, String)((i + 1).ToString, val)).ToList
                lst.ForEach(Sub(kvp As KeyValuePair(Of String, String)) dic.Add(kvp.Key, kvp.Value))
                IniFileHelper.WriteSection("Titelbezeichnungen", dic, KonfigIniFilePath)
            End Set
        End Property

        ''' <summary>
        ''' The value is shared by all instances and filled on first use. The check is IsNothing, so
        ''' a missing registry value is cached as "" and not looked up again for the life of the
        ''' process.
        ''' </summary>
        Private Shared _VelvelorPathServer As String
        Private Shared ReadOnly Property VelvelorPathServer As String
            Get
                If IsNothing(_VelvelorPathServer) Then
                    Dim strPath As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Calvario\Pfade", "Velvelor", False)
                    ' Nothing from the helper is turned into "", so the path concatenations never
                    ' receive Nothing.
                    _VelvelorPathServer = If(strPath Is Nothing, "", strPath)
                End If
                Return _VelvelorPathServer
            End Get
        End Property

        ''' <summary>
        ''' Only stores the company number; no file is read or written until a property is accessed.
        ''' </summary>
        Public Sub New(pintFirmenNr As Integer)
            _FirmenNr = pintFirmenNr
        End Sub
    End Class
End Namespace
