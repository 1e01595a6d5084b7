' Exposes to COM a transmitter that moves licence, customer-address and program-version data
' between the local database, reached through DataAccess, and a SQL Server web server reached
' through repositories. Init must run first, because it configures the local database and picks
' the web server connection that most other members use. Shared fields carry state between calls:
' the licence set, the last web customer row and the parsed address data, so earlier calls change
' what later ones return. Data crosses the interface as pipe-joined Key=Value strings. Public
' members catch their exceptions and report failure through LastError and a fallback result
' instead of throwing.
Imports CommonLIC.Classes
Imports LIC_Transmit_Interfaces
Imports Common.VB.Classes
Imports Common.VB.Classes.Cryptography
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace LIC_Transmit
''' <summary>
''' ComClassAttribute takes the class, interface and event identifiers that COM clients are
''' registered against; changing any of them breaks clients already bound to this class.
''' </summary>
<ComClass("c2b4f32d-931a-46bc-b082-456e880d049b", "addcb4dc-967e-4b29-9b80-62b86cf67734", "210edd93-7ab8-4102-a2dd-2829aaf977c8")>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class Transmit
    Implements ITransmitter

#Region "Fields"

    Private _LicTransmitDir As String
    ''' <summary>
    ''' Licence set shared by LizenzenEinlesen, ReadLicenceFromVelvelorDB, WriteLicencesToWebServer
    ''' and GetLicencesFromWebServer. Init resets it to Nothing; the readers create a new LicInfo on
    ''' demand and then Copy into it, so later reads reuse that same instance.
    ''' </summary>
    Private _LicInfo As LicInfo
    ''' <summary>
    ''' Last customer row fetched from or written to the web server. Once it is set,
    ''' GetSetupBerechtigung and the GetWebServerKunde... members answer from it and ignore their
    ''' address argument. Init does not clear it, so it survives a re-initialisation.
    ''' </summary>
    Private _WebServerTabelleKunden As Common.VB.Data.Entities.WebKunde
    ''' <summary>
    ''' Address and key values parsed by SetVelvelorAdressDaten; GetTabelleKundenWebServer reads it
    ''' to choose how to look the customer up on the web server. Init resets it to Nothing.
    ''' </summary>
    Private _VelvelorAdressDaten As Classes.VelvelorAdressDaten

    Private _VelvelorLic As New Velvelor_LIC

    ''' <summary>
    ''' Message of the most recent failure. Most public members reset it to an empty string on
    ''' entry, so it describes only the last call, and reading IsInternetAvailable clears it as
    ''' well.
    ''' </summary>
    Private _LastError As String
    ''' <summary>
    ''' Local database access created by Init. Its DBType decides whether the local read and write
    ''' members do anything at all, and its FirmenNr selects the company whose tables are used.
    ''' </summary>
    Private _DataAccess As DataAccess
    ''' <summary>
    ''' Chosen in Init; every web repository in this class is constructed from it at the moment of
    ''' the call.
    ''' </summary>
    Private _ConnectionStringWebServer As String
    Private _DEBUG As Boolean
    Private _WebServerAblaufDatum As Date?
#End Region

#Region "Properties"

    Public ReadOnly Property ConnectionStringWebServer As String Implements ITransmitter.ConnectionStringWebServer
        Get
            ConnectionStringWebServer = _ConnectionStringWebServer
        End Get
    End Property

    ''' <summary>
    ''' Asks INetConChecker on every read instead of caching the answer. Reading the property clears
    ''' LastError as a side effect, so members that check it first start their own work with an
    ''' empty error text.
    ''' </summary>
    Public ReadOnly Property IsInternetAvailable As Boolean Implements ITransmitter.IsInternetAvailable
        Get
            _LastError = ""
            Try
                IsInternetAvailable = New Calvario.INetConCheck.INetConChecker().IsConnectedToInternet()
            Catch ex As Exception
                ' A failing check counts as offline; the exception text stays in LastError for the
                ' caller.
                _LastError = ErrorHelper.GetErrMsg(ex, True)
                IsInternetAvailable = False
            End Try
        End Get
    End Property

    Public ReadOnly Property LastError As String Implements ITransmitter.LastError
        Get
            LastError = _LastError
        End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' TransactionScopesEnabled is set through the type name, so it is shared state: creating any
    ''' Transmit switches transaction scopes on for every user of TransactionScopeFactory in the
    ''' process. WriteLicencesToWebServer uses such a scope.
    ''' </summary>
    Sub New()

        TransactionScopeFactory.TransactionScopesEnabled = True

    End Sub



    ''' <summary>
    ''' Synchronises licences with the web server for one customer GUID. If the server holds no
    ''' module licences for it, the local licences are uploaded through WriteLicencesToWebServer;
    ''' otherwise the server is the source: the local licence set is read, overwritten with the
    ''' server's customer flags and module list, and written back to the local database. The first
    ''' failing step returns False with a prefixed message in LastError.
    ''' </summary>
    Public Function GetLicencesFromWebServer(pstrKundeGUID As String) As Boolean Implements ITransmitter.GetLicencesFromWebServer

        _LastError = ""


        GetLicencesFromWebServer = False

        Try

            Dim strError As String = ""

            ' An empty GUID is turned into an exception so the common Catch below records it in
            ' LastError and returns False.
            If String.IsNullOrEmpty(pstrKundeGUID) Then
                Throw New ArgumentException("pstrKundeGUID darf nicht leer sein.", "pstrKundeGUID")
            End If

            ' Without a connection nothing is read or written, locally or remotely.
            If Me.IsInternetAvailable Then
                strError = ""
                ' Each repository is built per call from the current connection string, so a
                ' string replaced by a later Init takes effect on the next call.
                Dim objWebModulLizenzRepository = New WebModulLizenzRepository(_ConnectionStringWebServer)
                Dim lstWebModulLizenz As List(Of Entities.WebModulLizenz) = objWebModulLizenzRepository.GetListByKundeGUID(pstrKundeGUID, strError)

                ' The repositories report problems through the strError text passed to them rather
                ' than by throwing, so every repository call is followed by a check like this one.
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = "Fehler beim Lesen der Lizenzen vom Webserver" & vbNewLine & vbNewLine & strError
                    GetLicencesFromWebServer = False
                    Exit Function
                End If

                ' An empty server list switches the direction of the sync: the local licence set
                ' is pushed up instead of being replaced by server data.
                If IsNothing(lstWebModulLizenz) Or lstWebModulLizenz.Count = 0 Then
                    Dim Result As Boolean = Me.WriteLicencesToWebServer(pstrKundeGUID)
                    ' WriteLicencesToWebServer clears LastError on entry, so a non-empty value
                    ' here came from that call; its text is kept after the prefix.
                    If Not String.IsNullOrEmpty(_LastError) Or Not Result Then
                        _LastError = "Module konnten nicht auf Webserver geschrieben werden" & vbNewLine & vbNewLine & _LastError
                        GetLicencesFromWebServer = False
                        Exit Function
                    End If
                Else

                    ' Loads the local licence set into _LicInfo first; the server values below
                    ' overwrite only the provider, ErmittlungsPhaseAblaufDatum, the school flag
                    ' and the module list, so every other local licence field is kept.
                    Me.LizenzenEinlesen()
                    If Not String.IsNullOrEmpty(_LastError) Then
                        _LastError = "Die Lizenz-Informationen konnten nicht gelesen werden" & vbNewLine & vbNewLine & _LastError
                        GetLicencesFromWebServer = False
                        Exit Function
                    End If

                    Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                    ' The customer row supplies the flags that are copied into the local licence
                    ' further down.
                    Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeGUID(pstrKundeGUID, strError)

                    If Not String.IsNullOrEmpty(strError) Then
                        _LastError = "Fehler beim Lesen der Kundendaten vom Webserver" & vbNewLine & vbNewLine & strError
                        GetLicencesFromWebServer = False
                        Exit Function
                    End If

                    ' Licence rows without a matching customer row count as an error, and nothing
                    ' is written locally.
                    If IsNothing(objWebKunde) Then
                        strError = "WebServer KundenAdresse konnte nicht gefunden werden"
                        _LastError = strError
                        GetLicencesFromWebServer = False
                        Exit Function
                    End If

                    ' A server row saying JET while the local licence says SQL is corrected on the
                    ' server first. Together with the assignment below, the outcome is SQL
                    ' whenever either side says SQL: server False and local SQL sets the server to
                    ' True and keeps SQL locally; server True and local JET turns the local value
                    ' into SQL.
                    If Not objWebKunde.IstSQLServer And _LicInfo.DBProviderEnum = EnumDBProvider.SQL Then
                        objWebKunde.IstSQLServer = True
                        ' The filter is cleared and then holds only IstSQLServer and ID_Kunde for
                        ' this update.
                        objWebKundeRepository.PropertiesFilter.Clear()
                        objWebKundeRepository.PropertiesFilter.Add("IstSQLServer")
                        objWebKundeRepository.PropertiesFilter.Add("ID_Kunde")
                        objWebKundeRepository.Update(objWebKunde, strError)
                        If Not String.IsNullOrEmpty(strError) Then
                            _LastError = "Fehler beim Korrigieren der DB-Providers" & vbNewLine & vbNewLine & strError
                            GetLicencesFromWebServer = False
                            Exit Function
                        End If
                    End If

                    ' Cached so that later GetSetupBerechtigung and GetWebServerKunde... calls
                    ' answer without another lookup.
                    _WebServerTabelleKunden = objWebKunde
                    ' From here on the local licence follows the server's customer row for
                    ' provider, ErmittlungsPhaseAblaufDatum and IstSchule.
                    _LicInfo.DBProviderEnum = If(objWebKunde.IstSQLServer, EnumDBProvider.SQL, EnumDBProvider.JET)
                    _LicInfo.ErmittlungsPhaseAblaufDatum = objWebKunde.ErmittlungsPhaseAblaufDatum
                    _LicInfo.IstSchulVersion = objWebKunde.IstSchule

                    ' The module list is rebuilt from the server, not merged, so local modules
                    ' that the server does not list are dropped.
                    _LicInfo.ModulLicenseList.Clear()
                    For Each objWebModulLizenz As Entities.WebModulLizenz In lstWebModulLizenz
                        Dim objModulLicense = New ModulLicense
                        objModulLicense.Modul.ModulNr = objWebModulLizenz.ModulNr
                        objModulLicense.AnzahlLizenzen = objWebModulLizenz.AnzahlLizenzen
                        ' Only main-module rows carry their TestVersionAblaufDatum into the local
                        ' licence; other modules keep whatever a new ModulLicense holds.
                        If objWebModulLizenz.IstHauptModul Then
                            objModulLicense.TestVersionAblaufDatum = objWebModulLizenz.TestVersionAblaufDatum
                        End If
                        _LicInfo.ModulLicenseList.Add(objModulLicense)
                    Next
                    ' A fresh Velvelor_LIC receives a copy of the merged licence and stores it in
                    ' the local database through _DataAccess.
                    Dim VelvelorLic = New Velvelor_LIC
                    VelvelorLic.LicFile.LicInfo.Copy(_LicInfo)
                    VelvelorLic.WriteToDB(_DataAccess)
                End If

            Else
                _LastError = "Keine InternetVerbindung"
                GetLicencesFromWebServer = False
                Exit Function
            End If
            GetLicencesFromWebServer = True
        Catch ex As Exception
            ' Exceptions, including the ArgumentException for an empty GUID, end here with False
            ' and the formatted exception text.
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            GetLicencesFromWebServer = False
        Finally
            ' Runs on every path, including the early Exit Function returns, to release JET
            ' connections. An error here is recorded only when LastError is still empty, so the
            ' first failure of the call is the one reported; the same block closes most members
            ' below.
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Reports whether the customer may run setup. With a cached web customer the cached
    ''' SetupBerechtigung flag is returned and the argument is ignored; otherwise the customer is
    ''' looked up from the address string and the flag is read back out of the Key=Value text.
    ''' </summary>
    Public Function GetSetupBerechtigung(pstrVelvelorFirmenAdresse As String) As Boolean Implements ITransmitter.GetSetupBerechtigung


        _LastError = ""

        Try

            If IsNothing(_WebServerTabelleKunden) Then

                ' Without address data there is nothing to look up; the result is False and
                ' LastError stays empty.
                If String.IsNullOrEmpty(pstrVelvelorFirmenAdresse) Then
                    GetSetupBerechtigung = False
                    Exit Function
                End If

                Dim strSetupBerechtigung As String = ""
                Dim lstVelvelorAdresse As List(Of String)

                ' GetTabelleKundenWebServer also caches the customer it finds, so the next call
                ' takes the Else branch. When no customer is found it returns an empty string,
                ' Split yields one empty entry, nothing matches and the result is False.
                lstVelvelorAdresse = GetTabelleKundenWebServer(pstrVelvelorFirmenAdresse).Split("|"c).ToList
                If Not String.IsNullOrEmpty(_LastError) Then
                    GetSetupBerechtigung = False
                    Exit Function
                End If

                For Each str As String In lstVelvelorAdresse
                    ' The value is everything after the first '='; 'SetupBerechtigung=1' gives '1'
                    ' and therefore True, any other value gives False.
                    If str.Contains("SetupBerechtigung") Then
                        strSetupBerechtigung = str.Substring(str.IndexOf("=") + 1)
                    End If
                Next

                GetSetupBerechtigung = (strSetupBerechtigung = "1")

            Else
                GetSetupBerechtigung = _WebServerTabelleKunden.SetupBerechtigung

            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            GetSetupBerechtigung = False
        End Try


    End Function

    ''' <summary>
    ''' Looks up the customer on the web server from an address string and returns its data as
    ''' pipe-joined Key=Value pairs, caching the found row in _WebServerTabelleKunden. An unknown
    ''' customer or a missing connection gives an empty string without a message; only failures set
    ''' LastError.
    ''' </summary>
    Public Function GetTabelleKundenWebServer(pstrVelvelorFirmenAdresse As String) As String Implements ITransmitter.GetTabelleKundenWebServer

        GetTabelleKundenWebServer = String.Empty

        _LastError = ""

        Try
            Dim strError As String = ""

            ' An empty address string sets LastError here, whereas GetSetupBerechtigung returns
            ' False silently before it would call this member.
            If String.IsNullOrEmpty(pstrVelvelorFirmenAdresse) Then
                _LastError = "Keine Velvelor-Firmenadresse"
                Exit Function
            End If

            ' Parses the argument into _VelvelorAdressDaten, replacing any earlier parse;
            ' SetVelvelorAdressDaten clears LastError first, so a message here is its own parse
            ' error.
            SetVelvelorAdressDaten(pstrVelvelorFirmenAdresse)
            If Not String.IsNullOrEmpty(_LastError) Then
                Exit Function
            End If

            If IsNothing(_VelvelorAdressDaten) Then
                _LastError = "Objekt Velvelor-Firmenadresse konnte nicht gesetzt werden"
                Exit Function
            End If

            If Me.IsInternetAvailable Then
                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)

                ' The new entity is replaced by the repository result in every branch; a Nothing
                ' result leaves the output empty below.
                Dim objWebKunde As New Entities.WebKunde
                ' Lookup in decreasing precision: by KundeGUID when present, else by KundeNr and
                ' KundeLfdNr when both are set, else by the address fields. For example a string
                ' with KundeNr but KundeLfdNr=0 falls through to the address search, which still
                ' receives both numbers.
                If Not String.IsNullOrEmpty(_VelvelorAdressDaten.KundeGUID) Then
                    objWebKunde = objWebKundeRepository.GetByKundeGUID(_VelvelorAdressDaten.KundeGUID, strError)
                ElseIf Not String.IsNullOrEmpty(_VelvelorAdressDaten.KundeNr) And _VelvelorAdressDaten.LfdNr <> 0 Then
                    objWebKunde = objWebKundeRepository.GetByKundeNrKundeLfdNr(_VelvelorAdressDaten.KundeNr, _VelvelorAdressDaten.LfdNr, strError)
                Else
                    objWebKunde = objWebKundeRepository.GetByWDAdresse(_VelvelorAdressDaten.KundeNr, _VelvelorAdressDaten.LfdNr, _VelvelorAdressDaten.Name1, _VelvelorAdressDaten.PLZ, _VelvelorAdressDaten.Straße, _VelvelorAdressDaten.Ort, strError)
                End If

                ' A repository error returns an empty string and leaves any cached customer as it
                ' was.
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    GetTabelleKundenWebServer = String.Empty
                    Exit Function
                End If

                Dim lstVelvelorAdresse As New List(Of String)
                If Not IsNothing(objWebKunde) Then
                    ' The cache is refreshed only when a customer is found; a miss keeps the
                    ' earlier cached row.
                    _WebServerTabelleKunden = objWebKunde

                    ' These key names are what GetSetupBerechtigung and the GetWebServerKunde...
                    ' members search for, so renaming a key breaks those readers.
                    lstVelvelorAdresse.Add("KundeID=" & objWebKunde.ID_Kunde)
                    lstVelvelorAdresse.Add("KundeGUID=" & objWebKunde.KundeGUID)
                    lstVelvelorAdresse.Add("KundeNr=" & objWebKunde.KundeNr)
                    lstVelvelorAdresse.Add("KundeLfdNr=" & objWebKunde.KundeLfdNr)
                    lstVelvelorAdresse.Add("Name1=" & objWebKunde.Name1)
                    lstVelvelorAdresse.Add("Name2=" & objWebKunde.Name2)
                    lstVelvelorAdresse.Add("Strasse=" & objWebKunde.Strasse)
                    lstVelvelorAdresse.Add("PLZ=" & objWebKunde.PLZ)
                    lstVelvelorAdresse.Add("Ort=" & objWebKunde.Ort)
                    ' The Boolean is written as 1 or 0 because GetSetupBerechtigung compares the
                    ' value with '1'.
                    If objWebKunde.SetupBerechtigung Then
                        lstVelvelorAdresse.Add("SetupBerechtigung=1")
                    Else
                        lstVelvelorAdresse.Add("SetupBerechtigung=0")
                    End If
                    ' AblaufDatum is optional and appears only when the server row holds a value.
                    If Not IsNothing(objWebKunde.AblaufDatum) Then
                        lstVelvelorAdresse.Add("AblaufDatum=" & objWebKunde.AblaufDatum.Value)
                    End If
                End If
                ' Example result:
                ' 'KundeID=7|KundeGUID=...|KundeNr=M900001|KundeLfdNr=1|Name1=...|...|SetupBerechtigung=0'.
                GetTabelleKundenWebServer = String.Join("|", lstVelvelorAdresse)

            Else
                GetTabelleKundenWebServer = String.Empty
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            GetTabelleKundenWebServer = String.Empty
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Returns the program-version rows stored on the web server for a customer, flattened into one
    ''' pipe-joined list with four entries per program: KundeGUID, ModulName, ModulNr and Version.
    ''' Two programs therefore give eight entries, and a reader has to regroup them by position
    ''' because the keys repeat.
    ''' </summary>
    Public Function GetTabelleProgrammeWebServer(pstrKundeGUID As String) As String Implements ITransmitter.GetTabelleProgrammeWebServer

        GetTabelleProgrammeWebServer = String.Empty

        _LastError = ""

        Try
            Dim strError As String = ""

            If String.IsNullOrEmpty(pstrKundeGUID) Then
                Throw New ArgumentException("pstrKundeGUID darf nicht leer sein.", "pstrKundeGUID")
            End If


            If Me.IsInternetAvailable Then
                strError = ""

                Dim objWebProgrammRepository = New WebProgrammRepository(_ConnectionStringWebServer)
                Dim lstWebProgramme As List(Of Entities.WebProgramm) = objWebProgrammRepository.GetListByKundeGUID(pstrKundeGUID, strError)

                Dim lstVelvelorAdresse As New List(Of String)
                ' A missing list yields an empty string; without a connection the result also
                ' stays empty and LastError is not set.
                If Not IsNothing(lstWebProgramme) Then

                    For Each objWebProgramm As Entities.WebProgramm In lstWebProgramme
                        lstVelvelorAdresse.Add("KundeGUID=" & objWebProgramm.KundeGUID)
                        lstVelvelorAdresse.Add("ModulName=" & objWebProgramm.ProgrammName)
                        lstVelvelorAdresse.Add("ModulNr=" & objWebProgramm.ModulNr)
                        lstVelvelorAdresse.Add("Version=" & objWebProgramm.Version)
                    Next

                End If
                GetTabelleProgrammeWebServer = String.Join("|", lstVelvelorAdresse)

            Else
                'nix übertragen
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Builds the local customer data string from two local sources, the VelvelorTransmit row and
    ''' the company address, and parses it into _VelvelorAdressDaten before returning it. The
    ''' transmit keys come first, so a combined result looks like
    ''' 'KundeGUID=..|KundeNr=..|KundeLfdNr=..|Anrede=..|Name1=..|...'.
    ''' </summary>
    Public Function GetTabelleVelvelorAdressDaten() As String Implements ITransmitter.GetTabelleVelvelorAdressDaten

        GetTabelleVelvelorAdressDaten = String.Empty

        _LastError = ""

        Try

            ' Each of these helpers resets LastError on entry, and SetVelvelorAdressDaten below
            ' does the same.
            Dim strVelvelorTransmit As String = Me.GetTabelleVelvelorTransmit
            Dim strVelvelorFirmenAdresse As String = Me.GetTabelleVelvelorFirmenAdresse
            Dim lstVelvelorTransmit As New List(Of String)
            Dim lstVelvelorFirmenAdresse As New List(Of String)

            ' An empty part is skipped rather than split, because splitting an empty string would
            ' add one empty entry and a stray separator to the join.
            If Not String.IsNullOrEmpty(strVelvelorTransmit) Then
                lstVelvelorTransmit = strVelvelorTransmit.Split("|"c).ToList
            End If
            If Not String.IsNullOrEmpty(strVelvelorFirmenAdresse) Then
                lstVelvelorFirmenAdresse = strVelvelorFirmenAdresse.Split("|"c).ToList
            End If
            lstVelvelorTransmit.AddRange(lstVelvelorFirmenAdresse)

            Dim Result As String = String.Join("|", lstVelvelorTransmit)
            ' The combined string is parsed here as well, so _VelvelorAdressDaten matches exactly
            ' what is returned.
            SetVelvelorAdressDaten(Result)

            GetTabelleVelvelorAdressDaten = Result


        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Reads the company address from the local database and returns it as pipe-joined Key=Value
    ''' pairs, or an empty string when no complete address exists. Error paths return Nothing, and
    ''' the property Straße is written under the key Strasse, which is the spelling the address
    ''' parsers in this class match.
    ''' </summary>
    Public Function GetTabelleVelvelorFirmenAdresse() As String Implements ITransmitter.GetTabelleVelvelorFirmenAdresse
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.

        GetTabelleVelvelorFirmenAdresse = String.Empty

        _LastError = ""
        Dim strError As String = ""


        Try
            ' With no local database configured the result is an empty string and no error is set.
            If _DataAccess.DBType = DataAccess.EnumDBType.Undefined Then
                Exit Function
            End If

            ' TransmitHelper.FeldKundeMailAnlegen runs against the address table before it is
            ' read; an error from it stops the read.
            Classes.TransmitHelper.FeldKundeMailAnlegen(_DataAccess, FirmenAdresseRepository.DBName, FirmenAdresseRepository.TableName, strError)

            If Not String.IsNullOrEmpty(strError) Then
                _LastError = strError
                Return Nothing
            End If

            Dim objFirmenAdresseRepository = New FirmenAdresseRepository(_DataAccess)
            ' Only these address properties are named in the filter before Get.
            With objFirmenAdresseRepository.PropertiesFilter
                .Add("Anrede")
                .Add("Name1")
                .Add("Name2")
                .Add("Name3")
                .Add("Name4")
                .Add("Straße")
                .Add("PLZ")
                .Add("Ort")
                .Add("EMail")
            End With
            ' A Nothing result from Get leads to an empty string below.
            Dim objFirmenAdresse As Entities.FirmenAdresse = objFirmenAdresseRepository.Get(strError)
            If Not String.IsNullOrEmpty(strError) Then
                _LastError = strError
                Return Nothing
            End If

            Dim lstVelvelorAdresse As New List(Of String)
            If Not IsNothing(objFirmenAdresse) Then

                ' An address counts as complete only when Name1, Straße, Ort and PLZ are all
                ' filled; a row with an empty PLZ, for example, gives an empty string, not a
                ' partial address. Anrede, Name2 to Name4 and EMail may be empty.
                If Not String.IsNullOrEmpty(objFirmenAdresse.Name1) And
                Not String.IsNullOrEmpty(objFirmenAdresse.Straße) And
                Not String.IsNullOrEmpty(objFirmenAdresse.Ort) And
                Not String.IsNullOrEmpty(objFirmenAdresse.PLZ) Then
                    lstVelvelorAdresse.Add("Anrede=" & objFirmenAdresse.Anrede)
                    lstVelvelorAdresse.Add("Name1=" & objFirmenAdresse.Name1)
                    lstVelvelorAdresse.Add("Name2=" & objFirmenAdresse.Name2)
                    lstVelvelorAdresse.Add("Name3=" & objFirmenAdresse.Name3)
                    lstVelvelorAdresse.Add("Name4=" & objFirmenAdresse.Name4)
                    lstVelvelorAdresse.Add("Strasse=" & objFirmenAdresse.Straße)
                    lstVelvelorAdresse.Add("PLZ=" & objFirmenAdresse.PLZ)
                    lstVelvelorAdresse.Add("Ort=" & objFirmenAdresse.Ort)
                    lstVelvelorAdresse.Add("EMail=" & objFirmenAdresse.EMail)
                End If
            End If
            Return String.Join("|", lstVelvelorAdresse)

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Reads the VelvelorTransmit row from the local database and returns its GUID, Kunde and LfdNr
    ''' under the keys KundeGUID, KundeNr and KundeLfdNr, the names GetTabelleKundenWebServer also
    ''' uses. No row gives an empty string, an error gives Nothing.
    ''' </summary>
    Public Function GetTabelleVelvelorTransmit() As String Implements ITransmitter.GetTabelleVelvelorTransmit
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.

        GetTabelleVelvelorTransmit = String.Empty

        _LastError = ""
        Dim strError As String = ""

        Try
            If _DataAccess.DBType = DataAccess.EnumDBType.Undefined Then
                Exit Function
            End If

            Dim objVelvelorTransmitRepository = New VelvelorTransmitRepository(_DataAccess)
            Dim objVelvelorTransmit As Entities.VelvelorTransmit = objVelvelorTransmitRepository.Get(strError)
            If Not String.IsNullOrEmpty(strError) Then
                _LastError = strError
                Return Nothing
            End If

            Dim lstVelvelorAdresse As New List(Of String)
            If Not IsNothing(objVelvelorTransmit) Then
                lstVelvelorAdresse.Add("KundeGUID=" & objVelvelorTransmit.GUID)
                lstVelvelorAdresse.Add("KundeNr=" & objVelvelorTransmit.Kunde)
                lstVelvelorAdresse.Add("KundeLfdNr=" & objVelvelorTransmit.LfdNr)
            End If
            Return String.Join("|", lstVelvelorAdresse)

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Fetches the customer's AblaufDatum from the web server and keeps it in
    ''' _WebServerAblaufDatum. A customer without a date returns the same fixed fallback date as
    ''' every failure path, so only LastError tells the two apart.
    ''' </summary>
    Public Function GetWebServerAblaufDatum(pstrKundeGUID As String) As Date Implements ITransmitter.GetWebServerAblaufDatum

        GetWebServerAblaufDatum = #1/1/1900#
        _LastError = ""

        Try
            If String.IsNullOrEmpty(pstrKundeGUID) Then
                Throw New ArgumentException("pstrKundeGUID darf nicht leer sein.", "pstrKundeGUID")
            End If

            Dim strError As String = ""

            If Me.IsInternetAvailable Then
                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)

                Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeGUID(pstrKundeGUID, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    GetWebServerAblaufDatum = #1/1/1900#
                    Exit Function
                End If
                _WebServerAblaufDatum = If(objWebKunde.AblaufDatum.HasValue, objWebKunde.AblaufDatum.Value, #1/1/1900#)
                GetWebServerAblaufDatum = _WebServerAblaufDatum.Value

            Else
                _LastError = "Keine InternetVerbindung"
                GetWebServerAblaufDatum = #1/1/1900#
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            GetWebServerAblaufDatum = #1/1/1900#
        End Try

    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Returns the web server's KundeGUID, from the cached customer when one exists, otherwise by
    ''' looking the customer up from the address string. GetWebServerKundeID, GetWebServerKundeLfdNr
    ''' and GetWebServerKundeNr follow the same pattern for their own keys.
    ''' </summary>
    Public Function GetWebServerKundeGUID(pstrVelvelorAdressDaten As String) As String Implements ITransmitter.GetWebServerKundeGUID
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
        _LastError = ""

        Try
            Dim strKundeGUID As String = ""
            If IsNothing(_WebServerTabelleKunden) Then
                Dim lstVelvelorAdresse As List(Of String) = GetTabelleKundenWebServer(pstrVelvelorAdressDaten).Split("|"c).ToList
                ' GetTabelleKundenWebServer cleared LastError on entry, so any text here is its
                ' failure.
                If Not String.IsNullOrEmpty(_LastError) Then
                    Return String.Empty
                End If

                ' Trace: in 'KundeGUID=abc' the '=' is at index 9, so Substring(10) gives 'abc'.
                ' With no such entry FirstOrDefault returns Nothing, which becomes an empty
                ' string; IndexOf then gives -1 and Substring(0) keeps it empty.
                strKundeGUID = lstVelvelorAdresse.FirstOrDefault(Function(str) str.StartsWith("KundeGUID="))
                strKundeGUID = If(strKundeGUID, String.Empty)
                strKundeGUID = strKundeGUID.Substring(strKundeGUID.IndexOf("=") + 1)

            Else
                strKundeGUID = _WebServerTabelleKunden.KundeGUID

            End If
            Return strKundeGUID

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            Return String.Empty
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Same lookup as GetWebServerKundeGUID, reading the KundeID entry or the cached ID_Kunde.
    ''' </summary>
    Public Function GetWebServerKundeID(pstrVelvelorFirmenAdresse As String) As Integer Implements ITransmitter.GetWebServerKundeID
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
        _LastError = ""

        Try
            Dim strKundeID As String = ""
            Dim intKundeID As Integer = 0
            If IsNothing(_WebServerTabelleKunden) Then
                Dim lstVelvelorAdresse As List(Of String) = GetTabelleKundenWebServer(pstrVelvelorFirmenAdresse).Split("|"c).ToList
                If Not String.IsNullOrEmpty(_LastError) Then
                    Return 0
                End If

                strKundeID = lstVelvelorAdresse.FirstOrDefault(Function(str) str.StartsWith("KundeID="))
                strKundeID = If(strKundeID, String.Empty)
                strKundeID = strKundeID.Substring(strKundeID.IndexOf("=") + 1)

            Else
                ' CStr turns the cached integer into text so both branches share the IsNumeric
                ' check below.
                strKundeID = CStr(_WebServerTabelleKunden.ID_Kunde)

            End If

            ' A missing or non-numeric value gives 0, the same value callers receive on failure;
            ' an empty string, for example, fails IsNumeric and stays 0.
            If IsNumeric(strKundeID) Then
                intKundeID = CInt(strKundeID)
            End If
            Return intKundeID

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            Return 0
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Same pattern for KundeLfdNr; a missing or non-numeric value yields 0.
    ''' </summary>
    Public Function GetWebServerKundeLfdNr(pstrVelvelorAdressDaten As String) As Integer Implements ITransmitter.GetWebServerKundeLfdNr
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
        _LastError = ""

        Try
            Dim strKundeLfdNr As String = ""
            Dim intKundeLfdNr As Integer = 0
            If IsNothing(_WebServerTabelleKunden) Then
                Dim lstVelvelorAdresse As List(Of String) = GetTabelleKundenWebServer(pstrVelvelorAdressDaten).Split("|"c).ToList
                If Not String.IsNullOrEmpty(_LastError) Then
                    Return 0
                End If

                strKundeLfdNr = lstVelvelorAdresse.FirstOrDefault(Function(str) str.StartsWith("KundeLfdNr="))
                strKundeLfdNr = If(strKundeLfdNr, String.Empty)
                strKundeLfdNr = strKundeLfdNr.Substring(strKundeLfdNr.IndexOf("=") + 1)

            Else
                strKundeLfdNr = CStr(_WebServerTabelleKunden.KundeLfdNr)

            End If

            If IsNumeric(strKundeLfdNr) Then
                intKundeLfdNr = CInt(strKundeLfdNr)
            End If
            Return intKundeLfdNr

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            Return 0
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Same pattern for KundeNr; a missing entry yields an empty string.
    ''' </summary>
    Public Function GetWebServerKundeNr(pstrVelvelorFirmenAdresse As String) As String Implements ITransmitter.GetWebServerKundeNr
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
        _LastError = ""

        Try
            Dim strKundeNr As String = ""
            If IsNothing(_WebServerTabelleKunden) Then
                Dim lstVelvelorAdresse As List(Of String) = GetTabelleKundenWebServer(pstrVelvelorFirmenAdresse).Split("|"c).ToList
                If Not String.IsNullOrEmpty(_LastError) Then
                    Return String.Empty
                End If

                strKundeNr = lstVelvelorAdresse.FirstOrDefault(Function(str) str.StartsWith("KundeNr="))
                strKundeNr = If(strKundeNr, String.Empty)
                strKundeNr = strKundeNr.Substring(strKundeNr.IndexOf("=") + 1)

            Else
                strKundeNr = _WebServerTabelleKunden.KundeNr

            End If
            Return strKundeNr

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            Return String.Empty
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Proposes a customer number with the M9 prefix from the web server's list of such numbers. It
    ''' does not clear LastError on entry, but reading IsInternetAvailable does. An empty server
    ''' list gives M900000; offline or on error the result is an empty string.
    ''' </summary>
    Public Function GetWebServerNaechsteFreieKundeNr() As String Implements ITransmitter.GetWebServerNaechsteFreieKundeNr
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.

        GetWebServerNaechsteFreieKundeNr = String.Empty

        Try
            Dim strError As String = String.Empty

            If Me.IsInternetAvailable Then
                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                ' GetListOfM9KundeNr supplies the rows whose numbers are scanned; which rows
                ' qualify is decided by the repository.
                Dim lstWebKunden As List(Of Entities.WebKunde) = objWebKundeRepository.GetListOfM9KundeNr(strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    GetWebServerNaechsteFreieKundeNr = String.Empty
                    Exit Function
                End If

                Dim ErgebnisKundeNr As String = "M900000"
                Dim ErgebnisKundeNrZahl As Integer = 0
                Dim KundeNrZahl As Integer = 0
                If lstWebKunden.Count = 0 Then
                    GetWebServerNaechsteFreieKundeNr = "M900000"
                    Exit Function
                Else
                    For Each objWebKunde As Entities.WebKunde In lstWebKunden
                        ' Substring(2) drops the two-character M9 prefix before parsing: 'M900041'
                        ' gives '00041', which TryParse reads as 41. A value that does not parse
                        ' sets the target to 0.
                        Integer.TryParse(ErgebnisKundeNr.Substring(2), ErgebnisKundeNrZahl)
                        Integer.TryParse(objWebKunde.KundeNr.Substring(2), KundeNrZahl)
                        ' KundeNrZahl is the parsed number plus one, so after the loop it holds
                        ' the value computed for the last entry processed.
                        KundeNrZahl += 1
                        If ErgebnisKundeNrZahl < KundeNrZahl Then
                            ErgebnisKundeNr = objWebKunde.KundeNr
                        End If
                    Next
                End If

                ' Format pads to five digits, so 42 becomes 'M900042'; a number above 99999 keeps
                ' all its digits instead of being cut.
                GetWebServerNaechsteFreieKundeNr = "M9" & Format(KundeNrZahl, "00000")

            Else
                GetWebServerNaechsteFreieKundeNr = String.Empty
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            GetWebServerNaechsteFreieKundeNr = String.Empty
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try
    End Function


    ''' <summary>
    ''' Finds the smallest positive KundeLfdNr not yet used on the web server for a customer number.
    ''' Every successful result is at least 1, so 0 signals failure. LastError is not cleared on
    ''' entry except through IsInternetAvailable.
    ''' </summary>
    Public Function GetWebServerNaechsteFreieLfdNr(pstrKundeNr As String) As Integer Implements ITransmitter.GetWebServerNaechsteFreieLfdNr


        Try

            If String.IsNullOrEmpty(pstrKundeNr) Then
                Throw New ArgumentException("pstrKundeNr darf nicht leer sein.", "pstrKundeNr")
            End If

            If Not Me.IsInternetAvailable Then
                _LastError = "Keine InternetVerbindung"
                Return 0
            End If

            Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
            ' Only the three columns the search needs are named in the filter.
            With objWebKundeRepository.PropertiesFilter
                .Add("ID_Kunde")
                .Add("KundeNr")
                .Add("KundeLfdNr")
            End With

            Dim strError As String = ""
            Dim lstWebKunden As List(Of Entities.WebKunde) = objWebKundeRepository.GetListByKundeNr(pstrKundeNr, strError)
            If Not String.IsNullOrEmpty(strError) Then
                _LastError = "Kundendaten konnten nicht vom Webserver gelesen werden" & vbNewLine & vbNewLine & strError
                Return 0
            End If

            Dim lstKundenLfdNr As List(Of Integer)
            ' Non-positive numbers are dropped and duplicates removed before sorting, so the list
            ' can be compared position by position with 1, 2, 3 and so on.
            lstKundenLfdNr = lstWebKunden.Where(Function(k) k.KundeLfdNr > 0).Select(Function(k) k.KundeLfdNr).Distinct.OrderBy(Function(lfdnr) lfdnr).ToList

            Dim intKundeLfdNr As Integer = 0
            ' The first position whose value differs from its 1-based index is a gap; {1, 2, 4}
            ' has 4 at index 2 where 3 was expected, so 3 is returned.
            For i = 0 To lstKundenLfdNr.Count - 1
                If lstKundenLfdNr(i) <> i + 1 Then
                    intKundeLfdNr = i + 1
                    Exit For
                End If
            Next
            ' No gap found: the number after the highest is used, so {1, 2, 3} gives 4 and an
            ' empty list gives 1.
            If intKundeLfdNr = 0 Then
                intKundeLfdNr = If(lstKundenLfdNr.Count > 0, lstKundenLfdNr.Max + 1, 1)
            End If

            Return intKundeLfdNr
        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            Return 0
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Decrypts with Coding.Decrypt and the same fixed key argument that
    ''' GetVelvelorKundeNrEncrypted passes to Coding.Encrypt; any failure returns an empty string
    ''' and sets LastError.
    ''' </summary>
    Public Function GetVelvelorKundeNrDecrypted(pstrKundeNrEncrypted As String) As String Implements ITransmitter.GetVelvelorKundeNrDecrypted
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
        _LastError = ""

        Try
            Dim Result As String = Coding.Decrypt(pstrKundeNrEncrypted, "<ENCRYPTION_KEY>")
            GetVelvelorKundeNrDecrypted = Result

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            GetVelvelorKundeNrDecrypted = String.Empty
        End Try
    End Function

#Disable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
    ''' <summary>
    ''' Counterpart of GetVelvelorKundeNrDecrypted with the same key argument; an empty string
    ''' signals failure.
    ''' </summary>
    Public Function GetVelvelorKundeNrEncrypted(pstrKundeNrDecrypted As String) As String Implements ITransmitter.GetVelvelorKundeNrEncrypted
#Enable Warning BC42105 ' Funktion gibt an allen Codepfaden keinen Wert zurück.
        _LastError = ""

        Try
            Dim Result As String = Coding.Encrypt(pstrKundeNrDecrypted, "<ENCRYPTION_KEY>")
            GetVelvelorKundeNrEncrypted = Result

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            GetVelvelorKundeNrEncrypted = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Prepares the instance: selects the company number, configures the local DataAccess, calls
    ''' TransmitHelper.CreateTableVelvelorTransmit and chooses the web server connection string. It
    ''' must run before the other members, which use _DataAccess and _ConnectionStringWebServer. A
    ''' repeated call clears _LicInfo, _VelvelorAdressDaten and LastError first, but keeps the
    ''' cached web customer.
    ''' </summary>
    Public Sub Init(pstrLicTransmitDir As String,
                    pstrJETDBDir As String,
                    pstrSQLServer As String,
                    pstrSQLUser As String,
                    pstrSQLPassword As String,
                    pintFirmenNr As Integer,
                    pbolDebug As Boolean) Implements ITransmitter.Init


        _LicInfo = Nothing
        _LicTransmitDir = pstrLicTransmitDir
        _LastError = ""
        _VelvelorAdressDaten = Nothing

        Try
            Dim intFirmenNr As Integer = 0
            ' A FirmenNr of 0 means the last one from TransmitHelper.GetLetzteFirmenNr; if that
            ' also gives 0, Init stops before creating _DataAccess and reports the error in
            ' LastError.
            If pintFirmenNr = 0 Then
                intFirmenNr = Classes.TransmitHelper.GetLetzteFirmenNr()
            Else
                intFirmenNr = pintFirmenNr
            End If

            If intFirmenNr = 0 Then
                _LastError = "Es ist ein Fehler aufgetreten: Firmennummer konnte nicht ermittelt werden"
                Exit Sub
            End If

            _DataAccess = New DataAccess
            With _DataAccess
                .DatabasePath = pstrJETDBDir
                .Server = pstrSQLServer
                .User = pstrSQLUser
                .Password = pstrSQLPassword
                ' A non-empty server name wins over a JET path. JET is chosen only when
                ' Velvelor.mdb exists in DatabasePath; TrimEnd strips a trailing backslash, so
                ' 'D:\Daten\' and 'D:\Daten' both lead to 'D:\Daten\Velvelor.mdb'. Otherwise
                ' DBType is Undefined and most local members return without doing anything or
                ' reporting an error.
                If Not String.IsNullOrEmpty(.Server) Then
                    .DBType = DataAccess.EnumDBType.SQL
                ElseIf Not String.IsNullOrEmpty(.DatabasePath) AndAlso IO.File.Exists(.DatabasePath.TrimEnd("\"c) & "\Velvelor.mdb") Then
                    .DBType = DataAccess.EnumDBType.JET
                Else
                    .DBType = DataAccess.EnumDBType.Undefined
                End If
                .FirmenNr = intFirmenNr
            End With
            Dim strError As String = ""

            ' Runs before the web connection is chosen, so an error here leaves
            ' _ConnectionStringWebServer as it was.
            Classes.TransmitHelper.CreateTableVelvelorTransmit(_DataAccess, strError)

            If Not String.IsNullOrEmpty(strError) Then
                _LastError = strError
                Exit Sub
            End If

            ' The debug flag selects one of two built-in connection strings, which differ only in
            ' their data source.
            If pbolDebug Then
                _DEBUG = True
                _ConnectionStringWebServer = "Data Source=192.168.1.10;Initial Catalog=SelreVex;Persist Security Info=True;User ID=sa;Password=<PASSWORD>"
            Else
                _DEBUG = False
                _ConnectionStringWebServer = "Data Source=licence-server.example;Initial Catalog=SelreVex;Persist Security Info=True;User ID=sa;Password=<PASSWORD>"
            End If
            ' Lizenz-Server aus der calsavex.ini ([Transmit] WebServer), sonst die Adresse oben
            Dim strWebServer As String = IniFileHelper.ReadFromIni("Transmit", "WebServer", "", New InstallInfo().GetCalsavexIniFilePath())
            ' SqlConnectionStringBuilder replaces only DataSource, so the catalog and credentials
            ' of the chosen built-in string are kept; an empty ini value leaves the string
            ' unchanged.
            If strWebServer <> "" Then _ConnectionStringWebServer = New SqlClient.SqlConnectionStringBuilder(_ConnectionStringWebServer) With {.DataSource = strWebServer}.ConnectionString

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub


    ''' <summary>
    ''' Reads the licence stored in the local database through Velvelor_LIC and copies it into
    ''' _LicInfo. As a Sub it reports failure only through LastError, which GetLicencesFromWebServer
    ''' and WriteLicencesToWebServer check right after calling it.
    ''' </summary>
    Public Sub LizenzenEinlesen() Implements ITransmitter.LizenzenEinlesen

        _LastError = ""

        Try

            Dim objVelvelor_Lic = New Velvelor_LIC
            If Not objVelvelor_Lic.ReadFromDB(_DataAccess) Then
                _LastError = "Die Lizenz-Informationen konnten nicht gelesen werden."
                Exit Sub
            End If

            ' Init resets _LicInfo to Nothing, so the first read after Init creates the instance
            ' here.
            If IsNothing(_LicInfo) Then
                _LicInfo = New LicInfo
            End If


            ' Copying into the existing instance keeps the object referenced by _LicInfo the same
            ' across reads.
            _LicInfo.Copy(objVelvelor_Lic.LicFile.LicInfo)

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a newline-separated list of licensed modules from the local database, main modules
    ''' followed by their LizenzText in parentheses; the text gathered in strError is this result,
    ''' not an error. An Undefined DBType gives an empty string, and LastError is not cleared on
    ''' entry.
    ''' </summary>
    Public Function ReadLicenceFromVelvelorDB() As String Implements ITransmitter.ReadLicenceFromVelvelorDB

        Dim strError As String = ""
        ReadLicenceFromVelvelorDB = ""

        Try
            If _DataAccess.DBType = DataAccess.EnumDBType.Undefined Then
                Exit Function
            End If

            Dim objVelvelor_Lic = New Velvelor_LIC
            If Not objVelvelor_Lic.ReadFromDB(_DataAccess) Then
                _LastError = "Die Lizenz-Informationen konnten nicht gelesen werden."
                Return ""
            End If

            If IsNothing(_LicInfo) Then
                _LicInfo = New LicInfo
            End If
            _LicInfo.Copy(objVelvelor_Lic.LicFile.LicInfo)

            For Each objModulLicense As ModulLicense In _LicInfo.ModulLicenseList
                Dim ModulName As String = objModulLicense.Modul.ModulName
                Dim LicTextAnzhal As String = objModulLicense.LizenzText
                ' Modules with zero licences are left out even if a test version is running. A
                ' main module named Lohn with LizenzText '5' adds 'Lohn(5)' and a line break; any
                ' other licensed module adds just its name.
                If objModulLicense.AnzahlLizenzen > 0 Then
                    If objModulLicense.Modul.IstHauptModul Then
                        strError = strError & ModulName & "(" & LicTextAnzhal & ")" & vbNewLine
                    Else
                        strError = strError & ModulName & vbNewLine
                    End If
                End If
            Next
            ReadLicenceFromVelvelorDB = strError

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            ReadLicenceFromVelvelorDB = String.Empty
        End Try


    End Function


    ''' <summary>
    ''' Parses a pipe-joined Key=Value string into a fresh VelvelorAdressDaten, so keys absent from
    ''' the string leave the new object's defaults, not earlier values. Keys are matched by
    ''' substring and the value is everything after the first '=', so 'PLZ=12345' sets PLZ to
    ''' '12345'. Numeric keys go through Integer.TryParse, so a non-numeric KundeID or KundeLfdNr
    ''' becomes 0.
    ''' </summary>
    Private Sub SetVelvelorAdressDaten(pstrVelvelorFirmenAdresse As String)

        _LastError = ""

        Try
            Dim lstVelvelorAdresse As List(Of String) = pstrVelvelorFirmenAdresse.Split("|"c).ToList
            _VelvelorAdressDaten = New Classes.VelvelorAdressDaten
            For Each str As String In lstVelvelorAdresse
                If str.Contains("KundeID") Then
                    Dim str1 = str.Substring(str.IndexOf("=") + 1)
                    Integer.TryParse(str1, _VelvelorAdressDaten.IDKunde)
                End If
                If str.Contains("KundeGUID") Then
                    _VelvelorAdressDaten.KundeGUID = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("KundeNr") Then
                    _VelvelorAdressDaten.KundeNr = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("KundeLfdNr") Then
                    Dim str1 = str.Substring(str.IndexOf("=") + 1)
                    Integer.TryParse(str1, _VelvelorAdressDaten.LfdNr)
                End If
                If str.Contains("Name1") Then
                    _VelvelorAdressDaten.Name1 = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("Name2") Then
                    _VelvelorAdressDaten.Name2 = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("Name3") Then
                    _VelvelorAdressDaten.Name3 = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("Name4") Then
                    _VelvelorAdressDaten.Name4 = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("PLZ") Then
                    _VelvelorAdressDaten.PLZ = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("Strasse") Then
                    _VelvelorAdressDaten.Straße = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("Ort") Then
                    _VelvelorAdressDaten.Ort = str.Substring(str.IndexOf("=") + 1)
                End If
                If str.Contains("EMail") Then
                    _VelvelorAdressDaten.EMail = str.Substring(str.IndexOf("=") + 1)
                End If
            Next

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sets AblaufDatumKunde on the web server row found by KundeGUID, with PropertiesFilter
    ''' holding only that column and ID_Kunde. The same read, change one property, Update pattern is
    ''' used by WriteHatInteresseArchivDMSToWebServer, WriteVelvelorName1ToWebServer and
    ''' WriteVelvelorTransmitKundeGuidToWebServer.
    ''' </summary>
    Public Function WriteAblaufDatumKundeToWebServer(pstrKundeGUID As String, pdtAblaufDatumKunde As Date) As Boolean Implements ITransmitter.WriteAblaufDatumKundeToWebServer

        WriteAblaufDatumKundeToWebServer = False
        _LastError = ""

        Try
            Dim strError As String = ""


            If Me.IsInternetAvailable Then

                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                objWebKundeRepository.PropertiesFilter.Add("AblaufDatumKunde")
                objWebKundeRepository.PropertiesFilter.Add("ID_Kunde")
                Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeGUID(pstrKundeGUID, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    WriteAblaufDatumKundeToWebServer = False
                    Exit Function
                End If

                objWebKunde.AblaufDatumKunde = pdtAblaufDatumKunde

                strError = ""
                objWebKundeRepository.Update(objWebKunde, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    'optional
                    _LastError = "Daten konnten nicht zum Webserver übetragen werden" & vbNewLine & vbNewLine & strError
                    WriteAblaufDatumKundeToWebServer = False
                    Exit Function
                End If
                WriteAblaufDatumKundeToWebServer = True

            Else
                _LastError = "Keine InternetVerbindung"
                WriteAblaufDatumKundeToWebServer = False
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteAblaufDatumKundeToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Same read, change, Update pattern as WriteAblaufDatumKundeToWebServer, for the
    ''' HatInteresseArchivDMS flag.
    ''' </summary>
    Public Function WriteHatInteresseArchivDMSToWebServer(pstrKundeGUID As String, pbolHatInteresseArchivDMS As Boolean) As Boolean Implements ITransmitter.WriteHatInteresseArchivDMSToWebserver

        WriteHatInteresseArchivDMSToWebServer = False
        _LastError = ""

        Try
            Dim strError As String = ""


            If Me.IsInternetAvailable Then

                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                objWebKundeRepository.PropertiesFilter.Add("HatInteresseArchivDMS")
                objWebKundeRepository.PropertiesFilter.Add("ID_Kunde")
                Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeGUID(pstrKundeGUID, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    WriteHatInteresseArchivDMSToWebServer = False
                    Exit Function
                End If

                objWebKunde.HatInteresseArchivDMS = pbolHatInteresseArchivDMS

                strError = ""
                objWebKundeRepository.Update(objWebKunde, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    'optional
                    _LastError = "Daten konnten nicht zum Webserver übetragen werden" & vbNewLine & vbNewLine & strError
                    WriteHatInteresseArchivDMSToWebServer = False
                    Exit Function
                End If
                WriteHatInteresseArchivDMSToWebServer = True

            Else
                _LastError = "Keine InternetVerbindung"
                WriteHatInteresseArchivDMSToWebServer = False
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteHatInteresseArchivDMSToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Uploads the licence set for a customer: IstSchule, IstSQLServer and
    ''' ErmittlungsPhaseAblaufDatum on the customer row are updated and the module licence rows are
    ''' replaced. The licence comes from pstrLizenzen through LicInfo.InitFromTextLine when given,
    ''' otherwise from the local database through LizenzenEinlesen. The customer must already exist
    ''' on the web server, and the cached customer is refreshed on success.
    ''' </summary>
    Public Function WriteLicencesToWebServer(pstrKundeGUID As String, Optional pstrLizenzen As String = "") As Boolean Implements ITransmitter.WriteLicencesToWebServer

        _LastError = ""

        WriteLicencesToWebServer = False

        Try

            Dim strError As String = ""

            If String.IsNullOrEmpty(pstrKundeGUID) Then
                Throw New ArgumentException("pstrKundeGUID darf nicht leer sein.", "pstrKundeGUID")
            End If

            If Me.IsInternetAvailable Then
                ' A non-empty licence text takes precedence and the local database is not read; an
                ' empty string selects LizenzenEinlesen.
                If Not String.IsNullOrEmpty(pstrLizenzen) Then
                    'wird nur aus Velvelortransfer aufgerufen
                    If IsNothing(_LicInfo) Then
                        _LicInfo = New LicInfo
                    End If
                    ' InitFromTextLine fills the existing or new LicInfo, and _LicInfo keeps that
                    ' content for later members.
                    _LicInfo.InitFromTextLine(pstrLizenzen)
                Else
                    'wird nur bei Transfer von Lic.Tom aufgerufen
                    Me.LizenzenEinlesen()
                    If Not String.IsNullOrEmpty(_LastError) Then
                        _LastError = "Die Lizenz-Informationen konnten nicht gelesen werden" & vbNewLine & vbNewLine & _LastError
                        WriteLicencesToWebServer = False
                        Exit Function
                    End If
                End If

                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeGUID(pstrKundeGUID, strError)

                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = "Kundendaten konnten nicht vom Webserver gelesen werden" & vbNewLine & vbNewLine & strError
                    WriteLicencesToWebServer = False
                    Exit Function
                End If

                If IsNothing(objWebKunde) Then
                    'Übertragung bei Lic.Tom erfordert das es einen Kunden auf dem Webserver gibt
                    _LastError = "WebServer KundenAdresse konnte nicht gefunden werden"
                    WriteLicencesToWebServer = False
                    Exit Function
                End If

                ' These three customer fields mirror the licence and are the only columns named in
                ' the update filter below.
                objWebKunde.IstSchule = _LicInfo.IstSchulVersion
                ' Undefined and JET both map to False, so only an SQL provider sets IstSQLServer.
                Select Case _LicInfo.DBProviderEnum
                    Case EnumDBProvider.Undefined
                        objWebKunde.IstSQLServer = False
                    Case EnumDBProvider.JET
                        objWebKunde.IstSQLServer = False
                    Case EnumDBProvider.SQL
                        objWebKunde.IstSQLServer = True
                End Select
                objWebKunde.ErmittlungsPhaseAblaufDatum = _LicInfo.ErmittlungsPhaseAblaufDatum

                Dim objWebModulLizenzRepository = New WebModulLizenzRepository(_ConnectionStringWebServer)
                ' All new rows are built before anything on the server changes, so an exception
                ' while building leaves the server untouched.
                Dim lstWebModulLizenz As New List(Of Entities.WebModulLizenz)

                For Each objModulLicense As ModulLicense In _LicInfo.ModulLicenseList
                    Dim ModulName As String = objModulLicense.Modul.ModulName
                    ' A module is uploaded when it has at least one licence or a test version
                    ' ending after today. With 0 licences, a test end yesterday is skipped, while
                    ' a test end next week is sent with AnzahlLizenzen 0.
                    If (objModulLicense.TestVersionAblaufDatum > Date.Today) Or
                    objModulLicense.AnzahlLizenzen > 0 Then
                        Dim objWebModulLizenz = New Entities.WebModulLizenz
                        ' Each row carries the customer GUID, the same key DeleteByKundeGUID uses
                        ' to remove the previous set.
                        objWebModulLizenz.KundeGUID = pstrKundeGUID
                        objWebModulLizenz.ModulName = ModulName
                        objWebModulLizenz.ModulNr = objModulLicense.Modul.ModulNr
                        objWebModulLizenz.AnzahlLizenzen = objModulLicense.AnzahlLizenzen
                        objWebModulLizenz.TestVersionAblaufDatum = objModulLicense.TestVersionAblaufDatum
                        objWebModulLizenz.IstHauptModul = objModulLicense.Modul.IstHauptModul
                        lstWebModulLizenz.Add(objWebModulLizenz)
                    End If
                Next

                ' Complete is reached only after the customer update, the delete and every insert
                ' succeeded; each Exit Function inside the block disposes the scope without
                ' calling it.
                Using scope = TransactionScopeFactory.CreateScope()

                    With objWebKundeRepository.PropertiesFilter
                        .Clear()
                        .Add("IstSchule")
                        .Add("IstSQLServer")
                        .Add("ErmittlungsPhaseAblaufDatum")
                    End With

                    objWebKundeRepository.Update(objWebKunde, strError)
                    ' Clearing right after Update leaves this repository without a column
                    ' restriction afterwards.
                    objWebKundeRepository.PropertiesFilter.Clear()

                    If Not String.IsNullOrEmpty(strError) Then
                        'optional
                        _LastError = "Daten konnten nicht zum Webserver übetragen werden" & vbNewLine & vbNewLine & strError
                        WriteLicencesToWebServer = False
                        Exit Function
                    End If

                    ' Delete followed by insert replaces the server's module list as a whole, so
                    ' rows for modules no longer licensed disappear.
                    objWebModulLizenzRepository.DeleteByKundeGUID(pstrKundeGUID, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        _LastError = "Versionliste Webserver konnte nicht gelöscht werden" & vbNewLine & vbNewLine & strError
                        WriteLicencesToWebServer = False
                        Exit Function
                    End If

                    For Each objWebModulLizenz As Entities.WebModulLizenz In lstWebModulLizenz
                        objWebModulLizenzRepository.Insert(objWebModulLizenz, strError)
                        If Not String.IsNullOrEmpty(strError) Then
                            _LastError = "Insert Versionliste Webserver nicht erfolgreich für Programm " & objWebModulLizenz.ModulName & vbNewLine & vbNewLine & strError
                            WriteLicencesToWebServer = False
                            Exit Function
                        End If
                    Next

                    scope.Complete()
                End Using

                ' Cached only after the scope completed, so GetSetupBerechtigung and the
                ' GetWebServerKunde... members see the row just written.
                _WebServerTabelleKunden = objWebKunde

            Else
                _LastError = "Keine InternetVerbindung"
                WriteLicencesToWebServer = False
                Exit Function
            End If

            WriteLicencesToWebServer = True


        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteLicencesToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Replaces the web server's program list for a customer with the sections
    ''' VersionIniReader.GetVersionIniSections returns, skipping sections without a Version. When no
    ''' usable section exists the server list stays unchanged and the result is still True.
    ''' </summary>
    Public Function WriteProgrammeToWebServer(pstrKundeGUID As String) As Boolean Implements ITransmitter.WriteProgrammeToWebServer


        WriteProgrammeToWebServer = False
        _LastError = ""

        Try
            Dim strError As String = String.Empty

            If String.IsNullOrEmpty(pstrKundeGUID) Then
                Throw New ArgumentException("pstrKundeGUID darf nicht leer sein.", "pstrKundeGUID")
            End If

            If Me.IsInternetAvailable Then

                Dim lstWebProgramme As New List(Of Entities.WebProgramm)
                ' Version data comes from the version ini through VersionIniReader, not from the
                ' local database.
                Dim lstVersionIniSection As List(Of Classes.VersionIniSection) = Classes.VersionIniReader.GetVersionIniSections(strError)

                For Each objVersionIniSection As Classes.VersionIniSection In lstVersionIniSection
                    If Not String.IsNullOrEmpty(objVersionIniSection.Version) Then
                        Dim objWebProgramm = New Entities.WebProgramm
                        objWebProgramm.KundeGUID = pstrKundeGUID
                        objWebProgramm.ProgrammName = objVersionIniSection.SectionName
                        objWebProgramm.Version = objVersionIniSection.Version
                        objWebProgramm.ModulNr = objVersionIniSection.ModulNr
                        ' Now.Date drops the time part, so GeändertAm holds today at midnight.
                        objWebProgramm.GeändertAm = Now.Date
                        lstWebProgramme.Add(objWebProgramm)
                    End If
                Next

                If lstWebProgramme.Count > 0 Then
                    Dim objWebProgrammRepository = New WebProgrammRepository(_ConnectionStringWebServer)
                    ' Existing rows for the GUID are deleted first and the new ones inserted one
                    ' by one; an insert error stops at that program and names its ProgrammName in
                    ' LastError.
                    objWebProgrammRepository.DeleteByKundeGUID(pstrKundeGUID, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        _LastError = "Versionliste Webserver konnte nicht geschrieben werden" & vbNewLine & vbNewLine & strError
                        WriteProgrammeToWebServer = False
                        Exit Function
                    End If

                    For Each objWebProgramm As Entities.WebProgramm In lstWebProgramme
                        objWebProgrammRepository.Insert(objWebProgramm, strError)
                        If Not String.IsNullOrEmpty(strError) Then
                            _LastError = "Insert Versionliste Webserver nicht erfolgreich für Programm " & objWebProgramm.ProgrammName & vbNewLine & vbNewLine & strError
                            WriteProgrammeToWebServer = False
                            Exit Function
                        End If
                    Next
                End If
            Else
                _LastError = "Keine InternetVerbindung"
                WriteProgrammeToWebServer = False
                Exit Function
            End If
            WriteProgrammeToWebServer = True

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteProgrammeToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function


    ''' <summary>
    ''' Stores KundeNr, KundeLfdNr and KundeGUID in the local VelvelorTransmit row, inserting the
    ''' row when none exists. Empty strings and a zero LfdNr mean leave unchanged, so callers can
    ''' set one value at a time. A missing database or table returns False without a message; once
    ''' Insert or Update has run the result is True, and a write error shows only in LastError.
    ''' </summary>
    Public Function WriteWebServerKundeNrInVelvelorTransmit(pstrKundeNr As String, pintKundeLfdNr As Integer, pstrKundeGUID As String) As Boolean Implements ITransmitter.WriteWebServerKundeNrInVelvelorTransmit

        WriteWebServerKundeNrInVelvelorTransmit = False
        _LastError = ""

        Try

            If _DataAccess.DBType = DataAccess.EnumDBType.Undefined Then
                Exit Function
            End If
            If Not _DataAccess.GetTableExists(VelvelorTransmitRepository.DBName, VelvelorTransmitRepository.TableName) Then
                'optional
                'für JET not ok
                Exit Function
            End If

            Dim IsNewRecord As Boolean = False
            Dim objVelvelorTransmitRepository = New VelvelorTransmitRepository(_DataAccess)
            Dim strError As String = ""
            Dim objVelvelorTransmit As VelvelorTransmit = objVelvelorTransmitRepository.Get(strError)
            If Not String.IsNullOrEmpty(strError) Then
                _LastError = strError
                Exit Function
            End If

            If IsNothing(objVelvelorTransmit) Then
                IsNewRecord = True
                objVelvelorTransmit = New Entities.VelvelorTransmit
            End If

            If Not String.IsNullOrEmpty(pstrKundeNr) Then
                objVelvelorTransmit.Kunde = pstrKundeNr
            End If
            If Not String.IsNullOrEmpty(pstrKundeGUID) Then
                objVelvelorTransmit.GUID = pstrKundeGUID
            End If
            If pintKundeLfdNr <> 0 Then
                objVelvelorTransmit.LfdNr = pintKundeLfdNr
            End If

            If IsNewRecord Then
                objVelvelorTransmitRepository.Insert(objVelvelorTransmit, strError)
            Else
                objVelvelorTransmitRepository.Update(objVelvelorTransmit, strError)
            End If
            If Not String.IsNullOrEmpty(strError) Then
                _LastError = strError
            End If

            WriteWebServerKundeNrInVelvelorTransmit = True

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteWebServerKundeNrInVelvelorTransmit = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Writes an address string to the local company address and the VelvelorTransmit row, then
    ''' parses it into _VelvelorAdressDaten. Progress is judged by LastError rather than by the
    ''' Boolean results, so a missing database or table, which returns False without a message, does
    ''' not stop the next step.
    ''' </summary>
    Public Function WriteVelvelorAdressDaten(pstrVelvelorAdressDaten As String) As Boolean Implements ITransmitter.WriteVelvelorAdressDaten


        WriteVelvelorAdressDaten = False
        _LastError = ""

        Try

            WriteVelvelorFirmenAdresse(pstrVelvelorAdressDaten)
            If Not String.IsNullOrEmpty(_LastError) Then
                WriteVelvelorAdressDaten = False
                Exit Function
            End If

            WriteVelvelorTransmitDaten(pstrVelvelorAdressDaten)
            If Not String.IsNullOrEmpty(_LastError) Then
                WriteVelvelorAdressDaten = False
                Exit Function
            End If

            ' Parsed last, so _VelvelorAdressDaten changes only when both writes left LastError
            ' empty.
            SetVelvelorAdressDaten(pstrVelvelorAdressDaten)

            WriteVelvelorAdressDaten = True

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorAdressDaten = False
        End Try

    End Function

    ''' <summary>
    ''' Updates or inserts the local company address from a Key=Value string. Only Name1, PLZ,
    ''' Strasse, Ort and EMail are applied; Anrede and Name2 to Name4 keep their stored values.
    ''' Returns True once Insert or Update has run, even when the write reported an error, so
    ''' callers check LastError too.
    ''' </summary>
    Public Function WriteVelvelorFirmenAdresse(pstrVelvelorAdressDaten As String) As Boolean Implements ITransmitter.WriteVelvelorFirmenAdresse

        _LastError = String.Empty
        WriteVelvelorFirmenAdresse = False

        Try
            If _DataAccess.DBType = DataAccess.EnumDBType.Undefined Then
                Exit Function
            End If

            ' Without the address table nothing is written and the result stays False with no
            ' message.
            If _DataAccess.GetTableExists(FirmenAdresseRepository.DBName, FirmenAdresseRepository.TableName) Then
                'optional
                Dim IsNewRecord As Boolean = False
                Dim objFirmenAdresseRepository = New FirmenAdresseRepository(_DataAccess)
                With objFirmenAdresseRepository.PropertiesFilter
                    .Add("Anrede")
                    .Add("Name1")
                    .Add("Name2")
                    .Add("Name3")
                    .Add("Name4")
                    .Add("Straße")
                    .Add("PLZ")
                    .Add("Ort")
                    .Add("EMail")
                End With
                Dim strError As String = ""
                Dim objFirmenAdresse As FirmenAdresse = objFirmenAdresseRepository.Get(strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    Exit Function
                End If

                ' No stored row yet: a new entity is filled from the string and inserted instead
                ' of updated.
                If IsNothing(objFirmenAdresse) Then
                    IsNewRecord = True
                    objFirmenAdresse = New Entities.FirmenAdresse
                End If

                Dim lstAdresse As List(Of String) = pstrVelvelorAdressDaten.Split("|"c).ToList
                For Each str As String In lstAdresse
                    ' Keys absent from the string leave the loaded value unchanged; a string
                    ' without EMail, for example, keeps the stored EMail.
                    If str.Contains("Name1") Then
                        objFirmenAdresse.Name1 = str.Substring(str.IndexOf("=") + 1)
                    End If
                    If str.Contains("PLZ") Then
                        objFirmenAdresse.PLZ = str.Substring(str.IndexOf("=") + 1)
                    End If
                    If str.Contains("Strasse") Then
                        objFirmenAdresse.Straße = str.Substring(str.IndexOf("=") + 1)
                    End If
                    If str.Contains("Ort") Then
                        objFirmenAdresse.Ort = str.Substring(str.IndexOf("=") + 1)
                    End If
                    If str.Contains("EMail") Then
                        objFirmenAdresse.EMail = str.Substring(str.IndexOf("=") + 1)
                    End If
                Next

                strError = ""
                If IsNewRecord Then
                    objFirmenAdresseRepository.Insert(objFirmenAdresse, strError)
                Else
                    objFirmenAdresseRepository.Update(objFirmenAdresse, strError)
                End If
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                End If

                WriteVelvelorFirmenAdresse = True
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorFirmenAdresse = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Pushes a changed address to the existing web server row found by KundeGUID. Only Name1, PLZ,
    ''' Strasse, Ort and EMail are applied, EMail going into EMailAdresse, and keys absent from the
    ''' string keep the server's values.
    ''' </summary>
    Public Function WriteVelvelorFirmenAdresseNachAenderungToWebServer(pstrVelvelorAdresse As String, pstrKundeGUID As String) As Boolean Implements ITransmitter.WriteVelvelorFirmenAdresseNachAenderungToWebServer

        _LastError = ""

        WriteVelvelorFirmenAdresseNachAenderungToWebServer = False

        Try
            Dim strError As String = ""

            If Me.IsInternetAvailable Then

                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                ' The filter names the address columns changed below plus ID_Kunde.
                objWebKundeRepository.PropertiesFilter.Add("Name1")
                objWebKundeRepository.PropertiesFilter.Add("Strasse")
                objWebKundeRepository.PropertiesFilter.Add("PLZ")
                objWebKundeRepository.PropertiesFilter.Add("Ort")
                objWebKundeRepository.PropertiesFilter.Add("EMailAdresse")
                objWebKundeRepository.PropertiesFilter.Add("ID_Kunde")
                Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeGUID(pstrKundeGUID, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    WriteVelvelorFirmenAdresseNachAenderungToWebServer = False
                    Exit Function
                End If

                Dim lstAdresse As List(Of String) = pstrVelvelorAdresse.Split("|"c).ToList
                Dim strAdresse As String = ""
                For Each strAdresse In lstAdresse
                    If strAdresse.Contains("Name1") Then
                        objWebKunde.Name1 = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("PLZ") Then
                        objWebKunde.PLZ = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("Strasse") Then
                        objWebKunde.Strasse = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("Ort") Then
                        objWebKunde.Ort = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("EMail") Then
                        objWebKunde.EMailAdresse = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                Next

                strError = ""
                objWebKundeRepository.Update(objWebKunde, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    'optional
                    _LastError = "Daten konnten nicht zum Webserver übetragen werden" & vbNewLine & vbNewLine & strError
                    WriteVelvelorFirmenAdresseNachAenderungToWebServer = False
                    Exit Function
                End If
                WriteVelvelorFirmenAdresseNachAenderungToWebServer = True

            Else
                _LastError = "Keine InternetVerbindung"
                WriteVelvelorFirmenAdresseNachAenderungToWebServer = False
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorFirmenAdresseNachAenderungToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Creates a new web server customer from an address string. KundeNr and KundeLfdNr come from
    ''' the string unless Name1 ends in '@', in which case a new M9 number is requested from
    ''' GetWebServerNaechsteFreieKundeNr and LfdNr becomes 1. Each new row gets LizenzAlarm set and
    ''' the current time as RegistriertAm.
    ''' </summary>
    Public Function WriteVelvelorFirmenAdresseToWebServer(pstrVelvelorFirmenAdresse As String) As Boolean Implements ITransmitter.WriteVelvelorFirmenAdresseToWebServer

        WriteVelvelorFirmenAdresseToWebServer = False
        _LastError = ""

        Try

            Dim strError As String = ""

            If Me.IsInternetAvailable Then
                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                ' Starts from an empty entity, so fields missing from the string keep the entity's
                ' defaults.
                Dim objWebKunde = New Entities.WebKunde
                Dim lstAdresse As List(Of String) = pstrVelvelorFirmenAdresse.Split("|"c).ToList
                Dim strAdresse As String = ""
                For Each strAdresse In lstAdresse
                    If strAdresse.Contains("Name1") Then
                        objWebKunde.Name1 = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("PLZ") Then
                        objWebKunde.PLZ = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("Strasse") Then
                        objWebKunde.Strasse = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("Ort") Then
                        objWebKunde.Ort = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("EMail") Then
                        objWebKunde.EMailAdresse = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    ' 'KundeNr' is not contained in 'KundeLfdNr', so this check and the next never
                    ' match the same entry.
                    If strAdresse.Contains("KundeNr") Then
                        objWebKunde.KundeNr = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                    End If
                    If strAdresse.Contains("KundeLfdNr") Then
                        Dim strKundeLfdNr As String = strAdresse.Substring(strAdresse.IndexOf("=") + 1)
                        ' A non-numeric KundeLfdNr leaves 0.
                        Integer.TryParse(strKundeLfdNr, objWebKunde.KundeLfdNr)
                    End If
                Next

                ' Right with length 1 returns the last character: 'Muster@' requests a fresh
                ' number, 'Muster' keeps the parsed one. That call resets LastError through
                ' IsInternetAvailable.
                If Right(objWebKunde.Name1, 1) = "@" Then
                    objWebKunde.KundeNr = Me.GetWebServerNaechsteFreieKundeNr
                    objWebKunde.KundeLfdNr = 1
                End If

                objWebKunde.LizenzAlarm = True
                objWebKunde.RegistriertAm = Date.Now()

                strError = ""
                ' Insert, not Update, so each call adds another customer row.
                objWebKundeRepository.Insert(objWebKunde, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    'optional
                    _LastError = "Daten konnten nicht zum Webserver übetragen werden" & vbNewLine & vbNewLine & strError
                    WriteVelvelorFirmenAdresseToWebServer = False
                    Exit Function
                End If
                WriteVelvelorFirmenAdresseToWebServer = True

            Else
                _LastError = "Keine InternetVerbindung"
                WriteVelvelorFirmenAdresseToWebServer = False
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorFirmenAdresseToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Same read, change, Update pattern as WriteAblaufDatumKundeToWebServer, replacing Name1.
    ''' </summary>
    Public Function WriteVelvelorName1ToWebServer(pstrName1 As String, pstrKundeGUID As String) As Boolean Implements ITransmitter.WriteVelvelorName1ToWebServer

        WriteVelvelorName1ToWebServer = False
        _LastError = ""

        Try
            Dim strError As String = ""

            If Me.IsInternetAvailable Then
                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                objWebKundeRepository.PropertiesFilter.Add("Name1")
                objWebKundeRepository.PropertiesFilter.Add("ID_Kunde")
                Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeGUID(pstrKundeGUID, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    WriteVelvelorName1ToWebServer = False
                    Exit Function
                End If

                objWebKunde.Name1 = pstrName1

                strError = ""
                objWebKundeRepository.Update(objWebKunde, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    'optional
                    _LastError = "Daten konnten nicht zum Webserver übetragen werden" & vbNewLine & vbNewLine & strError
                    WriteVelvelorName1ToWebServer = False
                    Exit Function
                End If
                WriteVelvelorName1ToWebServer = True

            Else
                _LastError = "Keine InternetVerbindung"
                WriteVelvelorName1ToWebServer = False
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorName1ToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Updates or inserts the local VelvelorTransmit row from a Key=Value string. KundeNr is taken
    ''' as text; KundeGUID and KundeLfdNr are applied only when the text after '=' parses as an
    ''' Integer, so a non-numeric value leaves the stored field unchanged. Like
    ''' WriteVelvelorFirmenAdresse it returns True once the write has run and reports write errors
    ''' only in LastError.
    ''' </summary>
    Public Function WriteVelvelorTransmitDaten(pstrVelvelorAdressDaten As String) As Boolean Implements ITransmitter.WriteVelvelorTransmitDaten

        WriteVelvelorTransmitDaten = False
        _LastError = String.Empty

        Try
            If _DataAccess.DBType = DataAccess.EnumDBType.Undefined Then
                Exit Function
            End If

            If _DataAccess.GetTableExists(VelvelorTransmitRepository.DBName, VelvelorTransmitRepository.TableName) Then
                'Optional
                'für JET not ok
                Dim IsNewRecord As Boolean = False
                Dim objVelvelorTransmitRepository = New VelvelorTransmitRepository(_DataAccess)
                Dim strError As String = ""
                Dim objVelvelorTransmit As VelvelorTransmit = objVelvelorTransmitRepository.Get(strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    Exit Function
                End If

                If IsNothing(objVelvelorTransmit) Then
                    IsNewRecord = True
                    objVelvelorTransmit = New Entities.VelvelorTransmit
                End If

                Dim lstAdresse As List(Of String) = pstrVelvelorAdressDaten.Split("|"c).ToList
                For Each str As String In lstAdresse
                    If str.Contains("KundeGUID") Then
                        Dim str1 = str.Substring(str.IndexOf("=") + 1)
                        Dim strNummer As Integer = 0
                        If Integer.TryParse(str1, strNummer) Then
                            objVelvelorTransmit.GUID = str.Substring(str.IndexOf("=") + 1)
                        End If
                    End If
                    If str.Contains("KundeNr") Then
                        objVelvelorTransmit.Kunde = str.Substring(str.IndexOf("=") + 1)
                    End If
                    If str.Contains("KundeLfdNr") Then
                        Dim str1 = str.Substring(str.IndexOf("=") + 1)
                        Dim strNummer As Integer = 0
                        If Integer.TryParse(str1, strNummer) Then
                            objVelvelorTransmit.LfdNr = CInt(str.Substring(str.IndexOf("=") + 1))
                        End If
                    End If
                Next

                strError = ""
                If IsNewRecord Then
                    objVelvelorTransmitRepository.Insert(objVelvelorTransmit, strError)
                Else
                    objVelvelorTransmitRepository.Update(objVelvelorTransmit, strError)
                End If
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                End If
                WriteVelvelorTransmitDaten = True
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorTransmitDaten = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try

    End Function

    ''' <summary>
    ''' Finds the web server row by KundeNr and LfdNr and stores the given KundeGUID on it,
    ''' following the read, change, Update pattern of WriteAblaufDatumKundeToWebServer.
    ''' </summary>
    Public Function WriteVelvelorTransmitKundeGuidToWebServer(pstrKundeNr As String, pintLfdNr As Integer, pstrKundeGUID As String) As Boolean Implements ITransmitter.WriteVelvelorTransmitKundeGuidToWebserver

        WriteVelvelorTransmitKundeGuidToWebServer = False
        _LastError = ""

        Try
            Dim strError As String = ""

            If Me.IsInternetAvailable Then
                Dim objWebKundeRepository = New WebKundeRepository(_ConnectionStringWebServer)
                objWebKundeRepository.PropertiesFilter.Add("KundeGUID")
                objWebKundeRepository.PropertiesFilter.Add("ID_Kunde")
                ' The row is found by KundeNr and LfdNr, since the GUID is the value being
                ' written.
                Dim objWebKunde As Entities.WebKunde = objWebKundeRepository.GetByKundeNrKundeLfdNr(pstrKundeNr, pintLfdNr, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    _LastError = strError
                    WriteVelvelorTransmitKundeGuidToWebServer = False
                    Exit Function
                End If

                objWebKunde.KundeGUID = pstrKundeGUID

                strError = ""
                objWebKundeRepository.Update(objWebKunde, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    'optional
                    _LastError = "Daten konnten nicht zum Webserver übetragen werden" & vbNewLine & vbNewLine & strError
                    WriteVelvelorTransmitKundeGuidToWebServer = False
                    Exit Function
                End If
                WriteVelvelorTransmitKundeGuidToWebServer = True

            Else
                _LastError = "Keine InternetVerbindung"
                WriteVelvelorTransmitKundeGuidToWebServer = False
                Exit Function
            End If

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorTransmitKundeGuidToWebServer = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Writes the version list from VersionIniReader into the version table of every local company
    ''' that has one, deleting that company's rows first. DataAccess.FirmenNr is switched per
    ''' company so each repository works on that company's tables, and is set back after the loop.
    ''' </summary>
    Public Function WriteVelvelorVersionsliste() As Boolean Implements ITransmitter.WriteVelvelorVersionsliste

        WriteVelvelorVersionsliste = False
        _LastError = ""

        Try

            Dim strError As String = String.Empty
            If _DataAccess.DBType = DataAccess.EnumDBType.Undefined Then
                Exit Function
            End If

            Dim lstVelvelorVersionsliste As New List(Of Classes.VelvelorVersionsliste)
            Dim lstVersionIniSection As List(Of Classes.VersionIniSection) = Classes.VersionIniReader.GetVersionIniSections(strError)

            For Each objVersionIniSection As Classes.VersionIniSection In lstVersionIniSection
                ' Only sections with a non-empty Version become rows, each dated today.
                If Not String.IsNullOrEmpty(objVersionIniSection.Version) Then
                    Dim objVelvelorVersionsliste = New Classes.VelvelorVersionsliste
                    objVelvelorVersionsliste.ProgrammName = objVersionIniSection.SectionName
                    objVelvelorVersionsliste.Versionsnummer = objVersionIniSection.Version
                    objVelvelorVersionsliste.ModulNr = objVersionIniSection.ModulNr
                    objVelvelorVersionsliste.GeaendertAm = Now.Date
                    lstVelvelorVersionsliste.Add(objVelvelorVersionsliste)
                End If
            Next

            ' Without any usable section no company is touched and the result is True.
            If lstVelvelorVersionsliste.Count > 0 Then
                ' The active company is remembered so it can be restored after all companies have
                ' been visited.
                Dim CurrentFirmenNr As Integer = _DataAccess.FirmenNr
                Dim lstVelvelorFirma As List(Of VelvelorFirma) = Classes.TransmitHelper.GetVelvelorFirmen(_DataAccess, strError)
                For Each objVelvelorFirma As VelvelorFirma In lstVelvelorFirma
                    _DataAccess.FirmenNr = objVelvelorFirma.RecordNr
                    ' Companies without the version table are skipped.
                    If _DataAccess.GetTableExists(Classes.VelvelorVersionslisteRepository.DBName, Classes.VelvelorVersionslisteRepository.TableName) Then
                        Dim objVelvelorVersionslisteRepository = New Classes.VelvelorVersionslisteRepository(_DataAccess)
                        ' DeleteAll empties this company's version table before the new rows go
                        ' in.
                        objVelvelorVersionslisteRepository.DeleteAll(strError)
                        If Not String.IsNullOrEmpty(strError) Then
                            _LastError = "Versionliste Webserver konnte nicht gelöscht werden" & vbNewLine & vbNewLine & strError
                            WriteVelvelorVersionsliste = False
                            Exit Function
                        End If

                        For Each objVelvelorVersionsliste As Classes.VelvelorVersionsliste In lstVelvelorVersionsliste
                            objVelvelorVersionslisteRepository.Insert(objVelvelorVersionsliste, strError)
                            If Not String.IsNullOrEmpty(strError) Then
                                _LastError = "Insert Versionliste Webserver nicht erfolgreich für Programm " & objVelvelorVersionsliste.ProgrammName & vbNewLine & vbNewLine & strError
                                WriteVelvelorVersionsliste = False
                                Exit Function
                            End If
                        Next
                    Else
                        WriteVelvelorVersionsliste = False
                    End If
                Next
                _DataAccess.FirmenNr = CurrentFirmenNr
            End If

            WriteVelvelorVersionsliste = True

        Catch ex As Exception
            _LastError = ErrorHelper.GetErrMsg(ex, True)
            WriteVelvelorVersionsliste = False
        Finally
            Try
                _DataAccess.DisposeAllJETDBConnections()
            Catch ex As Exception
                If String.IsNullOrEmpty(_LastError) Then
                    _LastError = ErrorHelper.GetErrMsg(ex, True)
                End If
            End Try
        End Try
    End Function

#End Region

End Class
End Namespace
