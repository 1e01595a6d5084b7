' Starts the external PhotoAppSynchro helper as a child process and turns its exit code into a
' result. GetDeviceListApp and UploadBautagebücher each build a command line from an action
' number, the registration key code from AppSettings and named, quoted parameters. Both pass it to
' StartPhotoAppSynchro, which blocks until the helper ends. ReturnValues names the exit codes the
' callers compare against, and GetReturnValueString labels a code for display. UploadBautagebücher
' also tells the user in a message box when an upload does not succeed.
Option Strict On
Option Explicit On
Imports Common.VB
Imports Common.VB.Dialogs
Imports System.IO
Imports System.Windows
Imports System.Diagnostics


Public Class InterfacePhotoApp

    ''' <summary>
    ''' Numbers sent to the helper as the Aktion argument to choose what it does.
    ''' </summary>
    Public Enum AktionValues

        AktionUploadDokumente = 9

        AktionGetDeviceList = 12

    End Enum

    ''' <summary>
    ''' Exit codes read back from the helper, grouped by thousands per area, with 9000s for missing
    ''' parameters. NoAction (0) is also what both public methods return when an exception is
    ''' caught.
    ''' </summary>
    Public Enum ReturnValues
        NoAction = 0

        KundeAktiviert = 1000
        KundeNichtRegistriert = 1001
        KundeRegistriert = 1002

        ConnectError = 1003

        ProjektNichtRegistriert = 1004

        InvalidAction = 1005

        XMLSuccess = 2000
        XMLFormatError = 2001
        ImportProjektError = 2002
        ImportKundeNotExist = 2003

        RegKeyCodeExist = 3000
        RegKeyCodeNotExist = 3001

        PhotoDownloadSuccess = 4000
        PhotosNotExist = 4002
        PhotoDownloadError = 4003

        RegKeyCodeDeleteSuccess = 5000
        RegKeyCodeDeleteError = 5001

        MitarbeiterLohnartUploadSuccess = 6000
        DokumentUploadSuccess = 6001
        DokumentUploadFailed = 6002
        DokumenteNotExist = 6003

        ZeitwerteDownloadSuccess = 7000
        ZeitwerteNotExist = 7002

        RegKeyCodeNotSet = 8001

        ParameterKundeNrNotExist = 9001
        ParameterXMLNotExist = 9002
        ParameterXMLFileNotExist = 9003
        ParameterRegKeyCodeNotExist = 9004
        ParameterPrjNrNotExist = 9005
        ParameterBezeichnungNotExist = 9006
        ParameterUploadFileNotExist = 9007
        ParameterAppCodeNotExist = 9008
        ParameterPrjNrKennungNotExist = 9009
        ParameterDachAppStatusNotExist = 9010
        ParameterAktionNotExist = 9011
        ParameterFirmenNrNotExist = 9012

        NetWorkNotAvailable = 9999

        AppRegistriert = 10000
        AppNichtRegistriert = 10001
        AppGetRegFailed = 10002

        XMLCreated = 11000
        XMLNotCreated = 11001
        DeviceListEmpty = 11002

        AdresseUnknown = 12000
        AdresseKunde = 12001
        AdresseBaustelle = 12002

        KatalogUploadSuccess = 13000
        KatalogXMLFileNotExist = 13001
        KatalogXMLFileFormatError = 13002
        KatalogSQLError = 13003
        KatalogUploadFailedSonstige = 13004

        DachAppPrjListSuccess = 14000
        DachAppPrjListNoProjects = 14001
        DachAppPrjListFailed = 14002
        DachAppPrjListXMLFailed = 14003

        DachAppXMLContentSuccess = 15000
        DachAppXMLContentEmpty = 15001
        DachAppXMLContentPrjUnknown = 15002
        DachAppXMLContentSQLError = 15003
        DachAppXMLContentXMLCreateFailed = 15004

        DachAppStatusSuccess = 16000
        DachAppStatusPrjNrNotExist = 16001
        DachAppStatusSQLError = 16002

        StartPhotoAppNotifiyIconSuccess = 21000

    End Enum

    ''' <summary>
    ''' Folder name below VelvelorPathClient that holds the helper executable.
    ''' </summary>
    Private Const Path_PhotoAppSynchro As String = "PhotoAppSynchro"

    Public Shared Function GetDeviceListApp(ByVal pstrAppCode As String, _
                                            ByVal pstrXMLFile As String) As Integer

        ' Stays 0 (NoAction) if the call throws, so the caller gets 0 after the error dialog.
        Dim intResult As Integer
        Dim intAktion As Integer = AktionValues.AktionGetDeviceList
        Dim strParaListe As String
        ' Each value is wrapped in double quotes as Name="value", so that values with spaces stay
        ' one argument.
        strParaListe = "Aktion=""" & intAktion.ToString & """" & _
                       " RegKeyCode=""" & AppSettings.RegKeyCode & """" & _
                       " AppCode=""" & pstrAppCode & """" & _
                       " XML=""" & pstrXMLFile & """"

        Try

            intResult = StartPhotoAppSynchro(strParaListe)

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

        Return intResult

    End Function

    Public Shared Function UploadBautagebücher(ByVal pintFirmenNr As Integer, _
                                               ByVal pstrPrjNr As String, _
                                               ByVal pstrBezeichnung As String, _
                                               ByVal pstrUploadFile As String, _
                                               ByVal pstrDeviceList As String) As Integer

        Try

            Dim strParaListe As String
            Dim intResult As Integer
            Dim intAktion As Integer = AktionValues.AktionUploadDokumente

            ' FirmenNr goes unquoted because it is an integer. Bezeichnung is free text, so it
            ' goes through EscapeArg to keep any quotes inside its own argument. DokuTyp 3 marks
            ' the document as a Bautagebuch.
            strParaListe = "FirmenNr=" & pintFirmenNr.ToString & _
                           " Aktion=""" & intAktion.ToString & """" & _
                           " RegKeyCode=""" & AppSettings.RegKeyCode & """" & _
                           " PrjNr=""" & pstrPrjNr & """" & _
                           " Bezeichnung=""" & EscapeArg(pstrBezeichnung) & """" & _
                           " UploadFile=""" & pstrUploadFile & """" & _
                           " DeviceList=""" & pstrDeviceList & """" & _
                           " DokuTyp=""3"""     'Bautagebuch

            intResult = StartPhotoAppSynchro(pstrParaList:=strParaListe)

            Dim strSelect As String = ""

            Select Case intResult

                ' The first character of the project number marks its kind and is dropped for
                ' display: "R123" shows as "Reparatur-Projekt 123", and "P45" as "Projekt 45".
                Case ReturnValues.ProjektNichtRegistriert
                    strSelect = "Bitte aktivieren Sie in Velvelor zuerst die Synchronisierung für " & _
                                "das " & If(Left(pstrPrjNr, 1) = "R", "Reparatur-", "") & _
                                "Projekt " & Mid(pstrPrjNr, 2)

                ' Success leaves strSelect empty, so no message box is shown.
                Case ReturnValues.DokumentUploadSuccess

                Case Else
                    ' The raw code plus its enum name when known, for example "Fehlercode: 8001
                    ' (RegKeyCodeNotSet)".
                    strSelect = "Fehlercode: " & GetReturnValueString(pintReturnValue:=intResult)

            End Select

            If Not String.IsNullOrEmpty(strSelect) Then
                MessageBox.Show("Übertragung des Bautagebuchs des " & If(Left(pstrPrjNr, 1) = "R", _
                                "Reparatur-", "") & "Projekts " & Mid(pstrPrjNr, 2) & " fehlgeschlagen." & _
                                vbNewLine & vbNewLine & strSelect, _
                                "WinPlaner - Fehlermeldung", _
                                MessageBoxButton.OK, MessageBoxImage.Exclamation)

            End If

            ' The helper's exit code is returned in every case, including after a failure message.
            UploadBautagebücher = intResult

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            UploadBautagebücher = 0
        End Try

    End Function

    Private Shared Function StartPhotoAppSynchro(ByVal pstrParaList As String) As Integer

        Dim myProzess As Process = Nothing
        ' VelvelorPathClient is concatenated as is, so it must end with a backslash.
        Dim strFileName As String = AppSettings.VelvelorPathClient & Path_PhotoAppSynchro & "\" & "PhotoAppSynchro.exe"

        ' A missing executable yields 8001 (RegKeyCodeNotSet in ReturnValues) without starting any
        ' process.
        If Not IO.File.Exists(strFileName) Then
            StartPhotoAppSynchro = 8001

        Else

            myProzess = New Process
            With myProzess
                .StartInfo.FileName = strFileName
                .StartInfo.Arguments = pstrParaList
                .StartInfo.CreateNoWindow = False
                ' The helper runs minimized; the caller's thread waits for it, so the calling
                ' window does not respond until it ends.
                .StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                .Start()

                .WaitForExit()

            End With

            Dim strMaxSek As Integer = 10
            Dim strExitSek As Integer

            Do

                If myProzess.HasExited = False Then
                    strExitSek += 1
                    If strExitSek > strMaxSek Then
                        Exit Do
                    Else
                        myProzess.Refresh()
                    End If
                End If

            Loop While myProzess.WaitForExit(milliseconds:=500) = False

            ' The helper's exit code becomes the result that callers map through ReturnValues.
            StartPhotoAppSynchro = myProzess.ExitCode
            ' ExitCode is read before Dispose, because disposing releases the process information
            ' it comes from.
            myProzess.Dispose()

        End If

    End Function

    ''' <summary>
    ''' Escapes a value for a quoted command-line argument, so that the helper reads it back
    ''' unchanged: a double quote becomes \" and backslashes before a quote or at the end are
    ''' doubled. For example, 24" Monitor gives 24\" Monitor.
    ''' </summary>
    Private Shared Function EscapeArg(ByVal pstrValue As String) As String
        If pstrValue Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder
        Dim intBackslashes As Integer = 0
        For Each c As Char In pstrValue
            If c = "\"c Then
                intBackslashes += 1
            ElseIf c = """"c Then
                ' Backslashes just before a quote are doubled and one more escapes the quote. For
                ' example, a\" becomes a\\\" .
                sb.Append("\"c, intBackslashes * 2 + 1)
                sb.Append(c)
                intBackslashes = 0
            Else
                ' Backslashes not followed by a quote are written unchanged.
                sb.Append("\"c, intBackslashes)
                sb.Append(c)
                intBackslashes = 0
            End If
        Next
        ' Trailing backslashes are doubled because the caller appends the closing quote right
        ' after them, so C:\ becomes C:\\.
        sb.Append("\"c, intBackslashes * 2)
        Return sb.ToString
    End Function

    Public Shared Function GetReturnValueString(pintReturnValue As Integer) As String

        Dim strText As String = pintReturnValue.ToString
        ' Only codes defined in ReturnValues get a name. For example, 2001 gives "2001
        ' (XMLFormatError)", while 4001 gives just "4001".
        If [Enum].IsDefined(GetType(ReturnValues), pintReturnValue) Then
            Dim intEnumValue As ReturnValues = CType(pintReturnValue, ReturnValues)
            strText &= " (" & intEnumValue.ToString & ")"
        End If

        Return strText

    End Function

End Class
