Imports Common.VB.Classes
Imports Dokumentenmanagement.API

Namespace Classes
  ''' <summary>
  ''' Alle AppSettings in einer Klasse gebündelt.
  ''' Als Singleton erzeugen und danach Zugriff über die Eigenschaft: App.Settings
  ''' </summary>
  ''' <remarks>Die eigentlichen Anwendungseinstellungen sind in den My.Settings gespeichert, die über die Projekteigenschaften verwaltet werden. 
  ''' Diese Klasse wieder holt diese Einstellungen in anderen Eigenschaften. Das Einlesen der Einstellungen erfolgt in der Startlogik: InitializeConfiguration() in WinMain.vb 
  ''' </remarks>
  Public Class AppSettings
    ''' <summary>
    ''' DataAccess and DokuMan are assigned from outside and start as Nothing. VelvelorFirmenNr can
    ''' only be read after DataAccess has been set.
    ''' </summary>
    Private _DataAccess As DataAccess
    Private _DokuMan As IDokumentenmanagement

    Private _AutoStart As Boolean = False
    Private _BenutzerNr As Integer = 0
    ''' <summary>
    ''' The two list fields start as Nothing, not as empty lists, so readers must handle Nothing.
    ''' The setters keep the caller's list itself, so later changes to that list show up here.
    ''' </summary>
    Private _BereichsAuswahl As List(Of String)
    Private _IsOPLizenziert As Boolean = False
    Private _IsWinArchivDMSLizenziert As Boolean = False
    Private _KategorienAuswahl As List(Of String)
    Private _OCR As Boolean = False
    ''' <summary>
    ''' Nothing in either date means that bound of the import range is not set.
    ''' </summary>
    Private _UebernahmeAb As DateTime?
    Private _UebernahmeBis As DateTime?
    ''' <summary>
    ''' This is the only switch that defaults to True: the licence is checked unless it is turned
    ''' off.
    ''' </summary>
    Private _WinArchivDMSLizenzPruefen As Boolean = True
    Private _VelvelorDokuPath As String = ""
    Private _VelvelorPathServer As String = ""
    ''' <summary>
    ''' Unlike the two path strings, the theme name starts as Nothing.
    ''' </summary>
    Private _TelerikTheme As String
    ''' <summary>
    ''' 25.07.2022   String: Dateipfad für die archivierten Dokumente im Laufwerk, bspw. "\\192.168.1.252\DokuDaten\DokumentenArchiv\DokuDaten\Doku"
    '''                      Wird in Form des Fensters FormVelvelor als Vorschlag verwendet.
    ''' </summary>
    Public Property VelvelorDokuPath() As String
      Get
        Return _VelvelorDokuPath
      End Get
      Set(value As String)
        _VelvelorDokuPath = value
      End Set
    End Property

    ''' <summary>
    ''' 28.09.2021   String: Pfad zum WinArchivServer: \\[servername od. ip-adresse]\DMSProgPath\WinArchivServer
    '''                      Wird nicht für die Oberfläche genutzt.
    ''' </summary>
    Public Property VelvelorPathServer() As String
      Get
        Return _VelvelorPathServer
      End Get
      Set(value As String)
        _VelvelorPathServer = value
      End Set
    End Property
    ''' <summary>
    ''' 25.10.2021   Subproperty des DataAccess-Objekts. Die Klasse DataAccess beinhaltet einen Service für Datenbankoperationen
    ''' </summary>
    Public ReadOnly Property VelvelorFirmenNr() As Integer

      Get
        ' Throwing here means a read before DataAccess is assigned fails instead of returning a
        ' number.
        If IsNothing(_DataAccess) Then
          Throw New InvalidOperationException("_DataAccess == null")
        Else
          Return _DataAccess.FirmenNr
        End If
      End Get
    End Property
    ''' <summary>
    ''' 04.03.2022   Schalter ob die Lizenz geprüft werden soll, oder ob unabhängig von der Lizenz archiviert wird.
    ''' </summary>
    Public Property WinArchivDMSLizenzPruefen() As Boolean
      Get
        Return _WinArchivDMSLizenzPruefen
      End Get
      Set(value As Boolean)
        _WinArchivDMSLizenzPruefen = value
      End Set
    End Property
    ''' <summary>
    ''' 06.12.2021   IsWinArchivDMSLizenziert: true, wenn die Lizenz in WinLicDMS gefunden wurde; 
    '''                                         false, wenn die Lizenz nicht vorhanden ist. 
    '''                                         False ist auch der Vorgabewert
    ''' </summary>
    Public Property IsWinArchivDMSLizenziert() As Boolean
      Get
        Return _IsWinArchivDMSLizenziert
      End Get
      Set(value As Boolean)
        _IsWinArchivDMSLizenziert = value
      End Set
    End Property
    ''' <summary>
    ''' 02.03.2022   OCR-Schalter
    ''' </summary>
    Public Property OCR() As Boolean
      Get
        Return _OCR
      End Get
      Set(value As Boolean)
        _OCR = value
      End Set
    End Property
    ''' <summary>
    ''' 20.09.2021   IsOPLizenziert: True, wenn die Lizenz in OptionWinDMS gefunden wurde; 
    '''                              False, wenn die Lizenz nicht vorhanden ist. 
    '''                              False ist auch der Vorgabewert
    ''' </summary>
    Public Property IsOPLizenziert() As Boolean
      Get
        Return _IsOPLizenziert
      End Get
      Set(value As Boolean)
        _IsOPLizenziert = value
      End Set
    End Property
    ''' <summary>
    ''' 30.09.2021   2. Übernahme ab... (als Datum) 
    '''                    ACHTUNG: Diese Eigenschaft ist vom Typ        Nullable(Of Date)  also Nullable Datum. 
    '''                    Da die Prüfung auf Inhalt nur im Dialog geschieht, 
    '''                    muss in der ICommand.Execute() Prozedur vor Aufruf des Bereichs eine saubere Datumsabfrage erfolgen
    '''                    Bsp:
    '''                        Dim pdatAb As Date?
    '''                        Dim pdatBis As Date?
    '''                        If Not App.Settings.UebernahmeAb Is Nothing Then pdatAb = App.Settings.UebernahmeAb
    '''                        If Not App.Settings.UebernahmeBis Is Nothing Then pdatBis = App.Settings.UebernahmeBis
    '''                        pdatAb = CType(pdatAb, DateTime)
    ''' </summary>
    Public Property UebernahmeAb() As DateTime?
      Get
        Return _UebernahmeAb
      End Get
      Set(value As DateTime?)
        ' If either side is Nothing, comparing two Date? values gives Nothing, which If treats as
        ' False. So the early exit only happens when both hold the same date. Setting Nothing over
        ' Nothing still assigns.
        If value = _UebernahmeAb Then Exit Property
        _UebernahmeAb = value
      End Set
    End Property
    ''' <summary>
    ''' 30.09.2021   3. Übernahme bis... (als Datum) 
    '''                    ACHTUNG: Diese Eigenschaft ist vom Typ        Nullable(Of Date)  also Nullable Datum. 
    '''                    Da die Prüfung auf Inhalt nur im Dialog geschieht, 
    '''                    muss in der ICommand.Execute() Prozedur vor Aufruf des Bereichs eine saubere Datumsabfrage erfolgen
    '''                    Bsp:
    '''                        Dim pdatAb As Date?
    '''                        Dim pdatBis As Date?
    '''                        If Not App.Settings.UebernahmeAb Is Nothing Then pdatAb = App.Settings.UebernahmeAb
    '''                        If Not App.Settings.UebernahmeBis Is Nothing Then pdatBis = App.Settings.UebernahmeBis
    '''                        pdatAb = CType(pdatAb, DateTime)
    ''' </summary>
    Public Property UebernahmeBis() As DateTime?
      Get
        Return _UebernahmeBis
      End Get
      Set(value As DateTime?)
        ' The same Nullable comparison rule as in UebernahmeAb applies.
        If value = _UebernahmeBis Then Exit Property
        _UebernahmeBis = value
      End Set
    End Property
    ''' <summary>
    ''' 16.09.2021   Benutzernummer. Wird in der Applikation nicht verwendet, da die RestAPI nur im AutoStart übergeben wird
    ''' </summary>
    Public Property BenutzerNr() As Integer
      Get
        Return _BenutzerNr
      End Get
      Set(value As Integer)
        _BenutzerNr = value
      End Set
    End Property
    ''' <summary>
    ''' 20.09.2021   Die Liste der zu verarbeitenden Bereiche:
    '''              Es wird als String übergeben, also könnte eigentlich wie folgt aussehen:
    '''                  "Eingangsrechnungen; Ausgangsrechnungen; Dokumente"
    '''              Die Trennsymbole werden in der Applikation defniert.
    ''' </summary>
    Public Property BereichsAuswahl() As List(Of String)
      Get
        Return _BereichsAuswahl
      End Get
      Set(value As List(Of String))
        _BereichsAuswahl = value
      End Set
    End Property
    ''' <summary>
    ''' 16.09.2021   Je nach Anwendung Liste der anzuzeigenden Kategorien:
    '''          werden später innerhalb der Anwendung noch verfeinert:
    '''          Unterkategorien können mit runden Klammern zusammengefasst werden.
    '''          Zb. ("Schaden - Lieferant - Beschädigung" od. "Stornierung")
    '''          Das Runde Klammer Paar ist die Trennung
    ''' </summary>
    Public Property KategorienAuswahl() As List(Of String)
      Get
        Return _KategorienAuswahl
      End Get
      Set(value As List(Of String))
        _KategorienAuswahl = value
      End Set
    End Property
    ''' <summary>
    ''' 04.02.2022   Eingestelltes Telerik Theme, das in EINSTELLUNGEN ausgewählt wird.
    '''  https://docs.telerik.com/devtools/wpf/themes/created-by-telerik#cobalt
    ''' </summary>
    Public Property TelerikTheme() As String
      Get
        Return _TelerikTheme
      End Get
      Set(value As String)
        _TelerikTheme = value
      End Set
    End Property
    ''' <summary>
    ''' 04.02.2022   Autostart-Schalter 
    '''              false: Standard-Voreinstellung;
    '''              true:  einlesen der Optionen für Durchlauf ohne Bedienungszugriff
    '''              Default-Wert: false
    ''' </summary>
    Public Property AutoStart() As Boolean
      Get
        Return _AutoStart
      End Get
      Set(value As Boolean)
        _AutoStart = value
      End Set
    End Property

    ''' <summary>
    ''' Replacing this object also changes what VelvelorFirmenNr returns.
    ''' </summary>
    Public Property DataAccess() As DataAccess
      Get
        Return _DataAccess
      End Get
      Set(value As DataAccess)
        _DataAccess = value
      End Set
    End Property

    Public Property DokuMan() As IDokumentenmanagement
      Get
        Return _DokuMan
      End Get
      Set(value As IDokumentenmanagement)
        _DokuMan = value
      End Set
    End Property

  End Class
End Namespace
