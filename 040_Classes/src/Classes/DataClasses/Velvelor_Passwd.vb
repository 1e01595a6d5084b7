' Models one row of the Passwd table in the Velvelor database: a user with contact data, SQL
' credentials, audit fields, many Boolean permission flags and a list of assigned companies.
' Instances are filled either from the database, where a shared SELECT string feeds InitByDataRow
' and the companies are then loaded by the user's Nummer, or in code as the built-in supervisor
' with every flag set. Clear resets all state and ensures Firmen holds a list, and the constructor
' calls it, so Copy and the loaders can work on Firmen directly. Errors are reported through a
' ByRef message string rather than thrown.
Imports System.Collections.Generic
Imports System.Linq
Imports Common.Classes
Imports System.Data

Namespace Classes.DataClasses
''' <summary>
''' Holds one user record; every property is a plain auto-property, so all rules about defaults and
''' loading live in Clear, Copy, InitByDataRow and the shared factory methods.
''' </summary>
Public Class Velvelor_Passwd
    ''' <summary>
    ''' Name of Database
    ''' </summary>
    Public Const DBNAME As String = "Velvelor"
    ''' <summary>
    ''' Name of Table
    ''' </summary>
    Public Const TABLENAME As String = "Passwd"

    ''' <summary>
    ''' Nummer given to the supervisor built by CreateSupervisor; companies for a user are looked up
    ''' by Nummer, not by RecordNr.
    ''' </summary>
    Public Const SUPERVISOR_PID As Integer = 999
    ''' <summary>
    ''' Private and read only by CreateSupervisor, which copies it into Passwd of the supervisor
    ''' instance.
    ''' </summary>
    Private Const SUPERVISOR_PASSWD As String = ""

#Region "Properties"
    ''' <summary>
    ''' Read from the RecordNr column; ReadFromDB and the company lookups key on Nummer instead, so
    ''' the two values must not be mixed up.
    ''' </summary>
    Public Property RecordNr() As Integer
    Public Property Nummer() As Integer
    ''' <summary>
    ''' Filled from the column whose name is the TABLENAME constant.
    ''' </summary>
    Public Property Passwd() As String
    Public Property Name() As String
    Public Property Tel() As String
    Public Property Fax() As String
    Public Property Handy() As String
    Public Property eMail() As String
    Public Property Homepage() As String
    Public Property Abteilung1() As String
    Public Property Abteilung2() As String
    Public Property Abteilung3() As String

    Public Property Kurzzeichen() As String
    Public Property FIBUKonto() As String
    Public Property SQLUser() As String
    Public Property SQLPasswd() As String

    Public Property AngelegtWer() As String
    ''' <summary>
    ''' The audit timestamps are kept as strings exactly as DataAccess.CStr returns them; no date
    ''' parsing happens here.
    ''' </summary>
    Public Property AngelegtWann() As String
    Public Property GeändertWer() As String
    Public Property GeändertWann() As String
    Public Property Projektgruppe() As String

    Public Property MareonPN() As String
    ''' <summary>
    ''' All Boolean flags below start as False after Clear and are set to True only by
    ''' CreateSupervisor or by the matching database column.
    ''' </summary>
    Public Property BenutzEinf() As Boolean
    Public Property AndereBenutzÄndern() As Boolean
    Public Property FirmaEinf() As Boolean
    Public Property FirmaLösch() As Boolean
    Public Property KonfigÄndern() As Boolean

    Public Property Login() As Boolean
    Public Property Lohndaten() As Boolean
    Public Property ArtLeistÄndern() As Boolean

    Public Property AufrufFirmendaten() As Boolean
    Public Property AufrufKunden() As Boolean
    Public Property AufrufLieferanten() As Boolean
    Public Property AufrufArchitekten() As Boolean
    Public Property AufrufInteressenten() As Boolean
    Public Property AufrufAdressen() As Boolean
    Public Property AufrufArtikel() As Boolean
    Public Property AufrufLeistungen() As Boolean
    Public Property AufrufLV() As Boolean
    Public Property AufrufSVSatz() As Boolean
    Public Property AufrufStammdaten() As Boolean
    Public Property AufrufProjekt() As Boolean
    Public Property AufrufReparatur() As Boolean
    Public Property AufrufNachkalk() As Boolean
    Public Property AufrufStatistik() As Boolean
    Public Property AufrufLager() As Boolean
    Public Property AufrufInventur() As Boolean
    Public Property AufrufBestellung() As Boolean
    Public Property AufrufText() As Boolean
    Public Property AufrufPlaner() As Boolean
    Public Property AufrufABI() As Boolean
    Public Property AufrufOP() As Boolean
    Public Property AufrufCAD() As Boolean
    Public Property AufrufTätigkeiten() As Boolean
    Public Property AufrufKonfiguration() As Boolean
    Public Property AufrufMitarbeiter() As Boolean
    Public Property AufrufMitarbeiterEinsehen() As Boolean
    Public Property AufrufFormulardesigner() As Boolean

    Public Property ZusatzRecht1() As Boolean
    Public Property ZusatzRecht2() As Boolean
    Public Property ZusatzRecht3() As Boolean
    Public Property ZusatzRecht4() As Boolean
    Public Property ZusatzRecht5() As Boolean
    Public Property ZusatzRecht6() As Boolean
    Public Property ZusatzRecht7() As Boolean
    Public Property ZusatzRecht8() As Boolean
    Public Property ZusatzRecht9() As Boolean
    Public Property ZusatzRecht10() As Boolean

    Public Property TechnischerPlatz() As Boolean

    Public Property ArtLeistAusFirmen() As Boolean

    ''' <summary>
    ''' Companies assigned to this user; loaded by Nummer through cdPID_Firma.GetFirmenListe, or for
    ''' the supervisor built from every company returned by Velvelor_Firma.GetFirmenListe.
    ''' </summary>
    Public Property Firmen() As List(Of cdPID_Firma)

#End Region


    ''' <summary>
    ''' Calling Clear here guarantees that Firmen is a list and not Nothing, which Copy relies on
    ''' when it calls Firmen.Clear.
    ''' </summary>
    Public Sub New()
        Me.Clear()
    End Sub

    ''' <summary>
    ''' Resets every property to its empty value: numbers to 0, strings to "", flags to False, and
    ''' Firmen to an empty list. ReadFromDB calls it before loading and again on failure, so a
    ''' failed read never leaves half-loaded data behind.
    ''' </summary>
    Public Sub Clear()

        '++++++++++++++++++++++++++++++++++
        'init
        Me.RecordNr = 0
        Me.Nummer = 0
        Passwd = ""
        Name = ""
        Tel = ""
        Fax = ""
        Handy = ""
        eMail = ""
        Homepage = ""
        Abteilung1 = ""
        Abteilung2 = ""
        Abteilung3 = ""

        Kurzzeichen = ""
        FIBUKonto = ""
        SQLUser = ""
        SQLPasswd = ""

        AngelegtWer = ""
        AngelegtWann = ""
        GeändertWer = ""
        GeändertWann = ""
        Projektgruppe = ""
        MareonPN = ""

        Me.BenutzEinf = False
        Me.AndereBenutzÄndern = False
        Me.FirmaEinf = False
        Me.FirmaLösch = False
        Me.KonfigÄndern = False
        Me.Login = False
        Lohndaten = False
        ArtLeistÄndern = False

        AufrufFirmendaten = False
        AufrufKunden = False
        AufrufLieferanten = False
        AufrufArchitekten = False
        AufrufInteressenten = False
        AufrufAdressen = False
        AufrufArtikel = False
        AufrufLeistungen = False
        AufrufLV = False
        AufrufSVSatz = False
        AufrufStammdaten = False
        AufrufProjekt = False
        AufrufReparatur = False
        AufrufNachkalk = False
        AufrufStatistik = False
        AufrufLager = False
        AufrufInventur = False
        AufrufBestellung = False
        AufrufText = False
        AufrufPlaner = False
        AufrufABI = False
        AufrufOP = False
        AufrufCAD = False
        AufrufTätigkeiten = False
        AufrufKonfiguration = False
        AufrufMitarbeiter = False
        AufrufMitarbeiterEinsehen = False
        AufrufFormulardesigner = False

        ZusatzRecht1 = False
        ZusatzRecht2 = False
        ZusatzRecht3 = False
        ZusatzRecht4 = False
        ZusatzRecht5 = False
        ZusatzRecht6 = False
        ZusatzRecht7 = False
        ZusatzRecht8 = False
        ZusatzRecht9 = False
        ZusatzRecht10 = False

        TechnischerPlatz = False
        ArtLeistAusFirmen = False

        ' An existing list is emptied rather than replaced, so any other code holding a reference
        ' to this same list sees it become empty as well.
        If IsNothing(Firmen) Then
            Firmen = New List(Of cdPID_Firma)
        End If
        Firmen.Clear()

    End Sub

    ''' <summary>
    ''' Copies every property of pSource onto this instance. Scalars are assigned directly; for
    ''' Firmen this instance keeps its own list and receives the source's elements, so later adds or
    ''' removes on either list do not affect the other.
    ''' </summary>
    Public Sub Copy(ByVal pSource As Velvelor_Passwd)

        RecordNr = pSource.RecordNr

        Nummer = pSource.Nummer
        Passwd = pSource.Passwd
        Name = pSource.Name
        Tel = pSource.Tel
        Fax = pSource.Fax
        Handy = pSource.Handy
        eMail = pSource.eMail
        Homepage = pSource.Homepage
        Abteilung1 = pSource.Abteilung1
        Abteilung2 = pSource.Abteilung2
        Abteilung3 = pSource.Abteilung3
        Kurzzeichen = pSource.Kurzzeichen
        FIBUKonto = pSource.FIBUKonto
        SQLUser = pSource.SQLUser
        SQLPasswd = pSource.SQLPasswd
        BenutzEinf = pSource.BenutzEinf
        AndereBenutzÄndern = pSource.AndereBenutzÄndern
        FirmaEinf = pSource.FirmaEinf
        FirmaLösch = pSource.FirmaLösch
        KonfigÄndern = pSource.KonfigÄndern
        Login = pSource.Login
        Lohndaten = pSource.Lohndaten
        ArtLeistÄndern = pSource.ArtLeistÄndern

        AufrufFirmendaten = pSource.AufrufFirmendaten
        AufrufKunden = pSource.AufrufKunden
        AufrufLieferanten = pSource.AufrufLieferanten
        AufrufArchitekten = pSource.AufrufArchitekten
        AufrufInteressenten = pSource.AufrufInteressenten
        AufrufAdressen = pSource.AufrufAdressen
        AufrufArtikel = pSource.AufrufArtikel
        AufrufLeistungen = pSource.AufrufLeistungen
        AufrufLV = pSource.AufrufLV
        AufrufSVSatz = pSource.AufrufSVSatz
        AufrufStammdaten = pSource.AufrufStammdaten
        AufrufProjekt = pSource.AufrufProjekt
        AufrufReparatur = pSource.AufrufReparatur
        AufrufNachkalk = pSource.AufrufNachkalk
        AufrufStatistik = pSource.AufrufStatistik
        AufrufLager = pSource.AufrufLager
        AufrufInventur = pSource.AufrufInventur
        AufrufBestellung = pSource.AufrufBestellung
        AufrufText = pSource.AufrufText
        AufrufPlaner = pSource.AufrufPlaner
        AufrufABI = pSource.AufrufABI
        AufrufOP = pSource.AufrufOP
        AufrufCAD = pSource.AufrufCAD
        AufrufTätigkeiten = pSource.AufrufTätigkeiten
        AufrufKonfiguration = pSource.AufrufKonfiguration
        AufrufMitarbeiter = pSource.AufrufMitarbeiter
        AufrufMitarbeiterEinsehen = pSource.AufrufMitarbeiterEinsehen
        AufrufFormulardesigner = pSource.AufrufFormulardesigner

        ZusatzRecht1 = pSource.ZusatzRecht1
        ZusatzRecht2 = pSource.ZusatzRecht2
        ZusatzRecht3 = pSource.ZusatzRecht3
        ZusatzRecht4 = pSource.ZusatzRecht4
        ZusatzRecht5 = pSource.ZusatzRecht5
        ZusatzRecht6 = pSource.ZusatzRecht6
        ZusatzRecht7 = pSource.ZusatzRecht7
        ZusatzRecht8 = pSource.ZusatzRecht8
        ZusatzRecht9 = pSource.ZusatzRecht9
        ZusatzRecht10 = pSource.ZusatzRecht10

        AngelegtWer = pSource.AngelegtWer
        AngelegtWann = pSource.AngelegtWann
        GeändertWer = pSource.GeändertWer
        GeändertWann = pSource.GeändertWann
        Projektgruppe = pSource.Projektgruppe
        MareonPN = pSource.MareonPN

        TechnischerPlatz = pSource.TechnischerPlatz
        ArtLeistAusFirmen = pSource.ArtLeistAusFirmen

        ' Needs Firmen and pSource.Firmen to be lists; the constructor guarantees this for
        ' instances built here, but a Nothing from a company loader assigned to either would
        ' throw.
        Firmen.Clear()
        ' Each element is added as it stands; if cdPID_Firma is a class, both lists then point to
        ' the same company objects.
        pSource.Firmen.ForEach(Sub(f) Firmen.Add(f))

    End Sub


#Region "Create Special Instances"
    ''' <summary>
    ''' Builds an in-memory supervisor user with every permission flag True and all companies from
    ''' Velvelor_Firma.GetFirmenListe attached; nothing is written to the database. On an exception
    ''' the empty instance created at the start is returned and prefstrErrMsg holds the exception
    ''' text.
    ''' </summary>
    Public Shared Function CreateSupervisor(ByVal pDA As Common.Classes.DataAccess, ByRef prefstrErrMsg As String) As Velvelor_Passwd

        Dim lclsRet As New Velvelor_Passwd
        ' Cleared first so a caller sees an empty message only when no step below reported an
        ' error.
        prefstrErrMsg = ""

        Try

            '++++++++++++++++++++++++++++++++++
            'erzeugen
            Dim lclsPasswd = New Velvelor_Passwd
            ' Name, Nummer and Passwd are set here; every other string stays "" from Clear, run by
            ' the constructor.
            With lclsPasswd
                .Name = "Supervisor"
                .Nummer = SUPERVISOR_PID
                .Passwd = SUPERVISOR_PASSWD

                .BenutzEinf = True
                .AndereBenutzÄndern = True
                .FirmaEinf = True
                .FirmaLösch = True
                .KonfigÄndern = True
                .Login = True
                .Lohndaten = True
                .ArtLeistÄndern = True

                .AufrufFirmendaten = True
                .AufrufKunden = True
                .AufrufLieferanten = True
                .AufrufArchitekten = True
                .AufrufInteressenten = True
                .AufrufAdressen = True
                .AufrufArtikel = True
                .AufrufLeistungen = True
                .AufrufLV = True
                .AufrufSVSatz = True
                .AufrufStammdaten = True
                .AufrufProjekt = True
                .AufrufReparatur = True
                .AufrufNachkalk = True
                .AufrufStatistik = True
                .AufrufLager = True
                .AufrufInventur = True
                .AufrufBestellung = True
                .AufrufText = True
                .AufrufPlaner = True
                .AufrufABI = True
                .AufrufOP = True
                .AufrufCAD = True
                .AufrufTätigkeiten = True
                .AufrufKonfiguration = True
                .AufrufMitarbeiter = True
                .AufrufMitarbeiterEinsehen = True
                .AufrufFormulardesigner = True

                .ZusatzRecht1 = True
                .ZusatzRecht2 = True
                .ZusatzRecht3 = True
                .ZusatzRecht4 = True
                .ZusatzRecht5 = True
                .ZusatzRecht6 = True
                .ZusatzRecht7 = True
                .ZusatzRecht8 = True
                .ZusatzRecht9 = True
                .ZusatzRecht10 = True

                .TechnischerPlatz = True
                .ArtLeistAusFirmen = True

            End With

            '++++++++++++++++++++++++++++++++++
            'Firmen
            Dim lstFirmen = Velvelor_Firma.GetFirmenListe(pDA, prefstrErrMsg, "", Nothing)
            ' GetFirmenListe is called with an empty filter and no parameters, and its results are
            ' turned into cdPID_Firma entries with RecordNr, Firmenname and the four audit fields.
            ' If it reports an error without throwing, the message stays in prefstrErrMsg while
            ' the supervisor is still returned.
            Dim llstPIDin As List(Of cdPID_Firma) = (From f In lstFirmen
                                                     Select New cdPID_Firma() With {.RecordNr = f.RecordNr,
                                                                                    .Firmenname = f.Firmenname,
                                                                                    .AngelegtWer = f.AngelegtWer,
                                                                                    .AngelegtWann = f.AngelegtWann,
                                                                                    .GeändertWer = f.GeändertWer,
                                                                                    .GeändertWann = f.GeändertWann}).ToList
            ' The entries are appended to the list created by the constructor, so
            ' lclsPasswd.Firmen holds exactly these companies.
            llstPIDin.ForEach(Sub(f) lclsPasswd.Firmen.Add(f))


            '++++++++++++++++++++++++++++++++++
            'return
            lclsRet = lclsPasswd

        Catch ex As Exception
            ' The exception text replaces any earlier message, and the empty instance is returned.
            prefstrErrMsg = ex.Message
        End Try

        Return lclsRet
    End Function


#End Region

#Region "Navigate"
    ''' <summary>
    ''' Returns all users matching an optional WHERE fragment, sorted by Name, each with its
    ''' companies loaded. The result is built in a local list and handed back only after every row
    ''' has loaded, so any failure returns an empty list with prefstrErrMsg set, never a partial
    ''' one.
    ''' </summary>
    Public Shared Function GetBenutzerListe(ByVal pDA As Common.Classes.DataAccess,
                                            ByRef prefstrErrMsg As String,
                                            Optional ByVal pstrSQLWhere As String = "",
                                            Optional ByVal pParamsDict As Dictionary(Of String, Object) = Nothing) As List(Of Velvelor_Passwd)
        Dim lstlstRet As New List(Of Velvelor_Passwd)
        prefstrErrMsg = ""

        Try
            '++++++++++++++++++++++++++++++++++
            'sql
            Dim lstrSQL As String = GetSQLReadString(pDA)

            ' The fragment is trimmed and lower-cased only for this check. "Login = 1" becomes
            ' "... FROM <table> WHERE  Login = 1", while "where Nummer = @n" is appended
            ' unchanged; a fragment like "where(" without a space after the keyword would get a
            ' second WHERE.
            If Not String.IsNullOrEmpty(pstrSQLWhere) Then
                If Not pstrSQLWhere.Trim.ToLower.StartsWith("where ") Then
                    lstrSQL = lstrSQL & " WHERE "
                End If
                lstrSQL = lstrSQL & " " & pstrSQLWhere
            End If
            ' The ORDER BY clause is always appended last, so pstrSQLWhere must not contain its
            ' own ORDER BY.
            lstrSQL = lstrSQL & " ORDER BY [Name]"

            ' pParamsDict supplies values for parameters named in pstrSQLWhere; with no filter it
            ' can stay Nothing.
            Dim lDS As DataSet = pDA.DBSelectDS(DBNAME, lstrSQL, pParamsDict)
            Dim pPasswd_ls As New List(Of Velvelor_Passwd)
            For Each lRow As DataRow In lDS.Tables(0).Rows

                '++++++++++++++++++++++++++++++++++
                'Init
                Dim lclsBenutzer = New Velvelor_Passwd
                ' InitByDataRow resets prefstrErrMsg to "" and sets it on failure; leaving the Try
                ' here skips the assignment to lstlstRet, so the result stays empty.
                If lclsBenutzer.InitByDataRow(lRow, prefstrErrMsg) = False Then
                    Exit Try
                End If

                '++++++++++++++++++++++++++++++++++
                'Firmen laden
                lclsBenutzer.Firmen = cdPID_Firma.GetFirmenListe(pDA, lclsBenutzer.Nummer, prefstrErrMsg, "", Nothing)

                ' The company loader reports errors through the same message variable, so a
                ' non-empty message after the call aborts the whole list.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Try
                End If
                pPasswd_ls.Add(lclsBenutzer)

            Next

            '++++++++++++++++++++++++++++++++++
            'Return
            lstlstRet = pPasswd_ls

        Catch ex As Exception
            ' Any exception, for example from DBSelectDS or from Tables(0) on an empty DataSet,
            ' ends up here and leaves the empty list as the result.
            prefstrErrMsg = ex.Message
        End Try


        Return lstlstRet

    End Function
#End Region

#Region "Read"
    ''' <summary>
    ''' Builds the SELECT with an explicit column list and the table name resolved by pDA for
    ''' DBNAME. Every column InitByDataRow reads must appear here, otherwise DataRow.Item throws for
    ''' the missing column and the row load fails.
    ''' </summary>
    Private Shared Function GetSQLReadString(ByVal pDA As Common.Classes.DataAccess) As String

        Dim lstrRet As String

        Dim lstrSQL As String
        lstrSQL = "SELECT RecordNr, Nummer, Passwd, Name, Tel, Fax, Handy, eMail, Homepage, " &
                  "Abteilung1, Abteilung2, Abteilung3, Kurzzeichen, FIBUKonto, SQLUser, SQLPasswd, " &
                  "AngelegtWer, AngelegtWann, GeändertWer, GeändertWann, Projektgruppe, MareonPN, " &
                  "BenutzEinf, AndereBenutzÄndern, FirmaEinf, FirmaLösch, KonfigÄndern, Login, " &
                  "Lohndaten, ArtLeistÄndern, " &
                  "AufrufFirmendaten, AufrufKunden, AufrufLieferanten, AufrufArchitekten, AufrufInteressenten, AufrufAdressen, AufrufArtikel, AufrufLeistungen, " &
                  "AufrufLV, AufrufSVSatz, AufrufStammdaten, " &
                  "AufrufProjekt, AufrufReparatur, AufrufNachkalk, AufrufStatistik, AufrufLager, " &
                  "AufrufInventur, AufrufBestellung, AufrufText, AufrufPlaner, AufrufABI, AufrufOP, " &
                  "AufrufCAD, AufrufTätigkeiten, AufrufKonfiguration, AufrufMitarbeiter, AufrufMitarbeiterEinsehen, AufrufFormulardesigner, " &
                  "ZusatzRecht1, ZusatzRecht2, ZusatzRecht3, ZusatzRecht4, ZusatzRecht5, ZusatzRecht6, ZusatzRecht7, ZusatzRecht8, ZusatzRecht9, ZusatzRecht10, " &
                  "TechnischerPlatz, " &
                  "ArtLeistAusFirmen"
        ' GetTableName decides how the table name is qualified; the callers append WHERE and ORDER
        ' BY clauses right after this FROM.
        lstrSQL = lstrSQL & " FROM " & pDA.GetTableName(DBNAME, TABLENAME)


        lstrRet = lstrSQL


        Return lstrRet
    End Function

    ''' <summary>
    ''' Copies one result row into this instance's properties through the DataAccess conversion
    ''' helpers. Returns True only when every column was read; on an exception it returns False with
    ''' the message set, and properties assigned before the failing column keep their new values.
    ''' Firmen is not touched here.
    ''' </summary>
    Private Function InitByDataRow(ByVal pRow As DataRow, ByRef prefstrErrMsg As String) As Boolean

        Dim lblnRet As Boolean = False
        ' Reset so that callers can treat a non-empty message after the call as an error.
        prefstrErrMsg = ""

        Try

            RecordNr = DataAccess.CInt(pRow.Item("RecordNr"))
            Nummer = DataAccess.CInt(pRow.Item("Nummer"))
            ' TABLENAME is "Passwd", which is also the name of the password column selected in
            ' GetSQLReadString.
            Passwd = DataAccess.CStr(pRow.Item(TABLENAME))
            Name = DataAccess.CStr(pRow.Item("Name"))
            Tel = DataAccess.CStr(pRow.Item("Tel"))
            Fax = DataAccess.CStr(pRow.Item("Fax"))
            Handy = DataAccess.CStr(pRow.Item("Handy"))
            eMail = DataAccess.CStr(pRow.Item("eMail"))
            Homepage = DataAccess.CStr(pRow.Item("Homepage"))
            Abteilung1 = DataAccess.CStr(pRow.Item("Abteilung1"))
            Abteilung2 = DataAccess.CStr(pRow.Item("Abteilung2"))
            Abteilung3 = DataAccess.CStr(pRow.Item("Abteilung3"))

            Kurzzeichen = DataAccess.CStr(pRow.Item("Kurzzeichen"))
            FIBUKonto = DataAccess.CStr(pRow.Item("FIBUKonto"))
            SQLUser = DataAccess.CStr(pRow.Item("SQLUser"))
            SQLPasswd = DataAccess.CStr(pRow.Item("SQLPasswd"))

            AngelegtWer = DataAccess.CStr(pRow.Item("AngelegtWer"))
            AngelegtWann = DataAccess.CStr(pRow.Item("AngelegtWann"))
            GeändertWer = DataAccess.CStr(pRow.Item("GeändertWer"))
            GeändertWann = DataAccess.CStr(pRow.Item("GeändertWann"))
            Projektgruppe = DataAccess.CStr(pRow.Item("Projektgruppe"))
            MareonPN = DataAccess.CStr(pRow.Item("MareonPN"))

            BenutzEinf = DataAccess.CBool(pRow.Item("BenutzEinf"))
            AndereBenutzÄndern = DataAccess.CBool(pRow.Item("AndereBenutzÄndern"))
            FirmaEinf = DataAccess.CBool(pRow.Item("FirmaEinf"))
            FirmaLösch = DataAccess.CBool(pRow.Item("FirmaLösch"))
            KonfigÄndern = DataAccess.CBool(pRow.Item("KonfigÄndern"))
            Login = DataAccess.CBool(pRow.Item("Login"))
            Lohndaten = DataAccess.CBool(pRow.Item("Lohndaten"))
            ArtLeistÄndern = DataAccess.CBool(pRow.Item("ArtLeistÄndern"))

            AufrufFirmendaten = DataAccess.CBool(pRow.Item("AufrufFirmendaten"))
            AufrufKunden = DataAccess.CBool(pRow.Item("AufrufKunden"))
            AufrufLieferanten = DataAccess.CBool(pRow.Item("AufrufLieferanten"))
            AufrufArchitekten = DataAccess.CBool(pRow.Item("AufrufArchitekten"))
            AufrufInteressenten = DataAccess.CBool(pRow.Item("AufrufInteressenten"))
            AufrufAdressen = DataAccess.CBool(pRow.Item("AufrufAdressen"))
            AufrufArtikel = DataAccess.CBool(pRow.Item("AufrufArtikel"))
            AufrufLeistungen = DataAccess.CBool(pRow.Item("AufrufLeistungen"))
            AufrufLV = DataAccess.CBool(pRow.Item("AufrufLV"))
            AufrufSVSatz = DataAccess.CBool(pRow.Item("AufrufSVSatz"))
            AufrufStammdaten = DataAccess.CBool(pRow.Item("AufrufStammdaten"))
            AufrufProjekt = DataAccess.CBool(pRow.Item("AufrufProjekt"))
            AufrufReparatur = DataAccess.CBool(pRow.Item("AufrufReparatur"))
            AufrufNachkalk = DataAccess.CBool(pRow.Item("AufrufNachkalk"))
            AufrufStatistik = DataAccess.CBool(pRow.Item("AufrufStatistik"))
            AufrufLager = DataAccess.CBool(pRow.Item("AufrufLager"))
            AufrufInventur = DataAccess.CBool(pRow.Item("AufrufInventur"))
            AufrufBestellung = DataAccess.CBool(pRow.Item("AufrufBestellung"))
            AufrufText = DataAccess.CBool(pRow.Item("AufrufText"))
            AufrufPlaner = DataAccess.CBool(pRow.Item("AufrufPlaner"))
            AufrufABI = DataAccess.CBool(pRow.Item("AufrufABI"))
            AufrufOP = DataAccess.CBool(pRow.Item("AufrufOP"))
            AufrufCAD = DataAccess.CBool(pRow.Item("AufrufCAD"))
            AufrufTätigkeiten = DataAccess.CBool(pRow.Item("AufrufTätigkeiten"))
            AufrufKonfiguration = DataAccess.CBool(pRow.Item("AufrufKonfiguration"))
            AufrufMitarbeiter = DataAccess.CBool(pRow.Item("AufrufMitarbeiter"))
            AufrufMitarbeiterEinsehen = DataAccess.CBool(pRow.Item("AufrufMitarbeiterEinsehen"))
            AufrufFormulardesigner = DataAccess.CBool(pRow.Item("AufrufFormulardesigner"))

            ZusatzRecht1 = DataAccess.CBool(pRow.Item("ZusatzRecht1"))
            ZusatzRecht2 = DataAccess.CBool(pRow.Item("ZusatzRecht2"))
            ZusatzRecht3 = DataAccess.CBool(pRow.Item("ZusatzRecht3"))
            ZusatzRecht4 = DataAccess.CBool(pRow.Item("ZusatzRecht4"))
            ZusatzRecht5 = DataAccess.CBool(pRow.Item("ZusatzRecht5"))
            ZusatzRecht6 = DataAccess.CBool(pRow.Item("ZusatzRecht6"))
            ZusatzRecht7 = DataAccess.CBool(pRow.Item("ZusatzRecht7"))
            ZusatzRecht8 = DataAccess.CBool(pRow.Item("ZusatzRecht8"))
            ZusatzRecht9 = DataAccess.CBool(pRow.Item("ZusatzRecht9"))
            ZusatzRecht10 = DataAccess.CBool(pRow.Item("ZusatzRecht10"))

            TechnischerPlatz = DataAccess.CBool(pRow.Item("TechnischerPlatz"))
            ArtLeistAusFirmen = DataAccess.CBool(pRow.Item("ArtLeistAusFirmen"))
            ' Set only after the last column, so any failing conversion or column lookup above
            ' leaves the result False.
            lblnRet = True

        Catch ex As Exception
            prefstrErrMsg = ex.Message
        End Try

        Return lblnRet

    End Function

    ''' <summary>
    ''' Loads the user whose Nummer equals pintNummer, together with that user's companies. Returns
    ''' True only when a row exists, it converts without error and the company load leaves no
    ''' message; in every other case, including no matching row, this instance is cleared and False
    ''' is returned.
    ''' </summary>
    Public Function ReadFromDB(ByVal pDA As Common.Classes.DataAccess,
                               ByVal pintNummer As Integer,
                               ByRef prefstrErrMsg As String) As Boolean

        Dim lblnRet As Boolean = False
        prefstrErrMsg = ""

        Try
            '++++++++++++++++++++++++++++++++++
            'init
            Me.Clear()

            '++++++++++++++++++++++++++++++++++
            'sql
            Dim lstrSQL As String
            ' The shared SELECT is reused so the column list always matches InitByDataRow.
            lstrSQL = GetSQLReadString(pDA)
            ' The value travels as the parameter Nummer instead of being placed into the SQL text.
            lstrSQL = lstrSQL & " Where Nummer=@Nummer"

            Dim lparamsDict As New Dictionary(Of String, Object)
            lparamsDict.Add("Nummer", pintNummer)

            Dim lDS As DataSet = pDA.DBSelectDS(DBNAME, lstrSQL, lparamsDict)
            ' With no match nothing is loaded and prefstrErrMsg stays "", so callers must check
            ' the return value to tell "not found" from an error.
            If lDS.Tables(0).Rows.Count > 0 Then
                ' Only the first row is used if several users share the same Nummer.
                If Me.InitByDataRow(lDS.Tables(0).Rows(0), prefstrErrMsg) = False Then
                    Exit Try
                End If

                '++++++++++++++++++++++++++++++++++
                'Firmen laden
                Me.Firmen = cdPID_Firma.GetFirmenListe(pDA, pintNummer, prefstrErrMsg, "", Nothing)

                '++++++++++++++++++++++++++++++++++
                'return
                lblnRet = String.IsNullOrEmpty(prefstrErrMsg)

            End If


        Catch ex As Exception
            prefstrErrMsg = ex.Message
        Finally
            ' Runs on every exit path, including an exception and Exit Try, so on False the caller
            ' always gets a fully reset instance with an empty Firmen list.
            If lblnRet = False Then
                Me.Clear()
            End If
        End Try

        Return lblnRet

    End Function

#End Region


End Class
End Namespace
