' Connects a COM add-in to OneNote. OneNote drives it through the IDTExtensibility2 methods for
' load, startup, shutdown and unload, and through IRibbonExtensibility plus the public ribbon
' callbacks for XML, images, visibility and clicks. On connection GetAppSettings fills the shared
' AppSettings from My.Settings, calsavex.ini and a one-shot parameter file in the temp folder; a
' license check then decides whether the ribbon group shows and whether the document-management
' interface is created. On startup a note section is copied from a template and opened; on
' shutdown its pages flagged as new are removed and, unless the section became empty, the file is
' passed to the document-management interface when licensed. A private AutoResetEvent makes
' shutdown wait until the copy exists and a worker thread has re-dated its pages, and ribbon
' clicks start STA threads that show selection dialogs and then insert an address or picture into
' the current page or publish that page to a .one file.
#Region "Imports"

Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml.Linq

Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports Common.VB.UserControls
Imports Dokumentenmanagement.API

Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.OneNote

#End Region

''' <summary>
''' COM identity of the add-in class; Office creates it through the registry entries that refer to
''' this Guid and ProgId, so both must stay in step with the registration.
''' </summary>
<Guid("17DBB94D-775C-4151-8301-30D504F6E3D2")>
<ProgId("RenneTia.Connect")>
Public Class Connect
    Implements IDTExtensibility2
    Implements IRibbonExtensibility

#Region "Private Const Fields"

#End Region

#Region "Private Fields"

    'In diesem Object wird die Erzeugung der Notiz-Kopie abgefangen, bis sie komplett erzeugt ist.
    Private _LockNoteCreationComplete As New AutoResetEvent(False)

    'Wird gesetzt, wenn LeereNotizSeitenLoeschen die Löschung der Notiz-Datei eingeleitet hat.
    Private _NotizDateiLoeschungGeplant As Boolean = False

#End Region

#Region "Ribbon-Buttons: Enabled"

    ''' <summary>
    ''' Ribbon getVisible callback for the customer-picture button, driven purely by what the
    ''' parameter file supplied.
    ''' </summary>
    Public Function btnKundenBildEinfuegen_GetVisible(ByVal control As IRibbonControl) As Boolean
        ' Example: KundenNr "4711" with AdressArt Kunde yields True; the same number with
        ' AdressArt Manuell, or an empty KundenNr, yields False.
        Return Not String.IsNullOrEmpty(AppSettings.KundenNr) And AppSettings.AdressArt <> Classes.DataClasses.Adresse.EnumAdressArt.Manuell
    End Function

    ''' <summary>
    ''' The project-picture button depends only on ProjektNr; the leading P or R was already
    ''' stripped in GetAppSettings, so "R777" arrives here as "777".
    ''' </summary>
    Public Function btnProjektBildEinfuegen_GetVisible(ByVal control As IRibbonControl) As Boolean
        Return Not String.IsNullOrEmpty(AppSettings.ProjektNr)
    End Function

#End Region

#Region "IRibbonExtensibility-Methoden"

    ''' <summary>
    ''' Called from Office when the associated ribbon is loaded.
    ''' </summary>
    Public Sub customUI_Load(ByVal pRibbonUI As IRibbonUI)
        ' The ribbon object is stored in the shared AppSettings; nothing in this class reads it
        ' back.
        AppSettings.RibbonUI = pRibbonUI
    End Sub

    ''' <summary>
    ''' Loads the images from the resource file for the ribbon.  Assumes PNG files with the same name as the image in the code.
    ''' </summary>
    ''' <returns>The stream for the image</returns>
    Public Function customUI_LoadImage(ByVal pstrImageName As String) As ComTypes.IStream
        ' Stays Nothing if anything below throws, so after the error box the ribbon receives no
        ' image for that control.
        Dim icpFinal As ComTypes.IStream = Nothing

        Try
            ' The image is encoded into this in-memory stream, and the stream itself, not a file,
            ' is handed to the ribbon through a COM IStream wrapper.
            Dim strmThumb As New MemoryStream
            Dim imgTemp As Image

            ' The requested name is lower-cased first, so the case labels must stay lower-case. A
            ' name matching no case leaves the stream empty, and that empty stream is still
            ' wrapped and returned.
            Select Case pstrImageName.ToLower
                Case "cad_32.png"
                    imgTemp = My.Resources.cad_32
                    ' Each bitmap resource is re-encoded as PNG here, whatever format it has in
                    ' the resources.
                    imgTemp.Save(strmThumb, System.Drawing.Imaging.ImageFormat.Png)

                Case "codexlogo.png"
                    ' The ribbon asks for "codexlogo.png" but gets the CalvarioLogo resource, so
                    ' the ribbon XML and this case must change together.
                    imgTemp = My.Resources.CalvarioLogo
                    imgTemp.Save(strmThumb, System.Drawing.Imaging.ImageFormat.Png)

                Case "save.png"
                    imgTemp = My.Resources.save
                    imgTemp.Save(strmThumb, System.Drawing.Imaging.ImageFormat.Png)

                ' The one icon entry takes a different route: Icon.Save writes .ico data rather
                ' than PNG, so the bytes match the requested file extension.
                Case "text_large.ico"
                    Dim icoTemp As Icon = My.Resources.Text_Large
                    icoTemp.Save(strmThumb)
            End Select

            'Wrap the memory stream in a COM IStream interop aware wrapper
            icpFinal = New COMStreamWrapper(strmThumb)

        Catch ex As Exception
            ' Every error box in this class uses OneNote's window as owner, so the message stays
            ' in front of OneNote instead of appearing behind it.
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.customUI_LoadImage: " & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Returned whether or not a case matched; the ribbon gets Nothing only after an exception.
        Return icpFinal

    End Function

    ''' <summary>
    ''' Returns the XML for the ribbon.  Assumes the XML is embedded in the resource file with the same name as the class.
    ''' </summary>
    ''' <param name="RibbonID"></param>
    ''' <returns></returns>
    Public Function GetCustomUI(ByVal RibbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        ' RibbonID is ignored, so the same CustomUI resource is returned for every ribbon OneNote
        ' asks for; the callback names in that XML must match the public methods of this class.
        Return My.Resources.CustomUI
    End Function

    Public Function GroupCalvario_GetVisible(ByVal control As IRibbonControl) As Boolean

        ' AddInSichtbar is assigned the license result near the end of OnConnection and hides or
        ' shows the whole group.
        Return AppSettings.AddInSichtbar

    End Function

    ''' <summary>
    ''' Required by IDTExtensibility2; other add-ins being loaded or unloaded need no reaction here.
    ''' </summary>
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements IDTExtensibility2.OnAddInsUpdate
    End Sub

    ''' <summary>
    ''' Shutdown order: wait for the note copy, remove pages flagged as new, then upload what is
    ''' left. The wait keeps the cleanup from running while SeitenDatumEinstellenAsync may still be
    ''' updating the same pages, and the cleanup must come before the upload because it sets
    ''' _NotizDateiLoeschungGeplant, which the upload condition reads.
    ''' </summary>
    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements IDTExtensibility2.OnBeginShutdown

        ' The wait below returns only after NotizAnlegen or its worker thread has set
        ' _LockNoteCreationComplete; OnStartupComplete, or OnConnection's Finally on a late load,
        ' is what starts that chain. Being an AutoResetEvent, one Set releases one wait and the
        ' event is unsignalled again.
        Try
            '*****************************************************************************
            '* Die Notiz-Kopie speichern.                                                *
            '*****************************************************************************

            'Sicherstellen, dass die Notiz-Kopie angelegt ist.
            _LockNoteCreationComplete.WaitOne()

            '------------------------------------------------------------------------
            ' Vielleicht gibt es noch überflüssige Seiten, die es zu löschen gilt.
            '------------------------------------------------------------------------
            LeereNotizSeitenLoeschen(AppSettings.NotizDatei)

            '-----------------------------------------------
            ' Notiz-Buch auch in WinArchivDMS speichern.
            '-----------------------------------------------
            If File.Exists(AppSettings.NotizDatei) AndAlso Not _NotizDateiLoeschungGeplant Then

                ' DokuMan is only assigned in OnConnection when the license was valid and
                ' IstModulAktiviert(1500) was true. The upload passes the project as "R" or "P"
                ' plus ProjektNr and puts KundenNr into exactly one of five address slots chosen
                ' by AdressArt; for example Lieferant with "4711" fills only the second slot, and
                ' Manuell leaves all five empty.
                If AppSettings.DokuMan IsNot Nothing AndAlso AppSettings.Lizenzierung.IstModulAktiviert(1500) Then

                    '*****************************************************************************
                    '* Das One-File nach WinArchivDMS kopieren.                                  *
                    '*****************************************************************************
                    AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr,
                                                            AppSettings.NotizDatei,
                                                            "I50", "Dokument aus OneNote Add-In", "Notiz", "",
                                                            String.Concat(If(AppSettings.Reparatur, "R", "P"), AppSettings.ProjektNr),
                                        If(AppSettings.AdressArt = Classes.DataClasses.Adresse.EnumAdressArt.Kunde, AppSettings.KundenNr, ""),
                                        If(AppSettings.AdressArt = Classes.DataClasses.Adresse.EnumAdressArt.Lieferant, AppSettings.KundenNr, ""),
                                        If(AppSettings.AdressArt = Classes.DataClasses.Adresse.EnumAdressArt.Architekt, AppSettings.KundenNr, ""),
                                        If(AppSettings.AdressArt = Classes.DataClasses.Adresse.EnumAdressArt.Interessent, AppSettings.KundenNr, ""),
                                        If(AppSettings.AdressArt = Classes.DataClasses.Adresse.EnumAdressArt.Sonstige, AppSettings.KundenNr, ""),
                                        "", "", Nothing, "", "", "", "", "")

                    ' The upload's outcome is read from LastError; a non-empty value is shown to
                    ' the user and shutdown carries on regardless.
                    If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                        MessageBox.Show(AppSettings.OneNoteWin32Window, "Das Dokument konnte nicht in WinArchivDMS gespeichert werden." & vbNewLine & vbNewLine & "Details:" & vbNewLine & AppSettings.DokuMan.LastError, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                End If
            End If

        Catch ex As Exception
            ' Any exception in the wait, cleanup or upload only produces a message; the method
            ' still returns normally to OneNote.
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.OnBeginShutdown: " & vbNewLine & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Load order: settings, then license, then user name, then the document-management interface.
    ''' Each failure shows a message and returns early, yet the Finally below still runs, so a late
    ''' load still creates the note copy.
    ''' </summary>
    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements IDTExtensibility2.OnConnection

        Try
            '*****************************************************************************
            '* Die Vorgaben aus dem Add-In-Aufruf muss als erstes ermittelt werden.      *
            '* Daher werden diese mit unveränderbaren Standard-Werten einitialisiert,    *
            '* da sie danach außerhalb des BIN-Ordners nicht mehr zur Verfügung stehen.  *
            '*****************************************************************************
            If Not GetAppSettings(application, addInInst) Then Return

            '*****************************************************************************
            '* Lizenz überprüfen.                                                        *
            '*****************************************************************************
            Dim strLizenzDateiPfad As String = PathHelper.GetProgramDataDirectory() & "\Calvario\Client\WinLizenzierung"
            ' Search path handed to LizenzPruefung: the Daten folder below VelvelorPfadServer,
            ' which GetAppSettings has already checked to contain calsavex.ini.
            Dim strSuchPfad As String = AppSettings.VelvelorPfadServer & "\Daten"

            ' Filled through the ByRef argument of LizenzPruefung and stored in AppSettings
            ' whether or not the check passes.
            Dim objLizenzierung As LIC_Check_Interfaces.ILizenzierung = Nothing
            Dim blnIstLizensiert As Boolean = Common.VB.Classes.Lizenzierung.LizenzPruefung(AppSettings.OneNoteWin32Window, strLizenzDateiPfad, strSuchPfad, AppSettings.DataAccess.Server, AppSettings.DataAccess.Password, AppSettings.DataAccess.User, 600, objLizenzierung)
            ' OnBeginShutdown and NotizSpeichern read AppSettings.Lizenzierung, so it is stored
            ' before the license result is evaluated.
            AppSettings.Lizenzierung = objLizenzierung

            If blnIstLizensiert Then

                'Lizenfreigabe einlesen.
                AppSettings.Lizenzierung.LizenzenEinlesen()
                ' LizenzenEinlesen reports problems through LastError; on error the method returns
                ' before AddInSichtbar and DokuMan are assigned.
                If Not String.IsNullOrEmpty(objLizenzierung.LastError) Then
                    Dim strErrTitle As String = "Fehler beim Einlesen der Lizenz-Informationen"
                    Dim strLizenzErrMsg As String = strErrTitle & vbCrLf & vbCrLf & "Details:" & vbCrLf & objLizenzierung.LastError
                    MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.OnConnection:" & vbNewLine & strLizenzErrMsg, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If


                '*****************************************************************************
                '* Die Bibliothek zum Aufruf der WinArchivDMS-Befehle laden.                 *
                '*****************************************************************************
                Dim strErrMsg As String = ""
                ' Looks up the user record for the BenutzerNr from the parameter file; errors come
                ' back through strErrMsg, and a Nothing result without an error is handled two
                ' lines below.
                Dim velvelorPasswd As VelvelorPasswd = (New VelvelorPasswdRepository(AppSettings.DataAccess)).GetByNummer(AppSettings.BenutzerNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strErrTitle As String = "Die Velvelor-Benutzer-Daten konnten nicht geladen werden."
                    Dim strErrDetail As String = vbCrLf & vbCrLf & "Details:" & vbCrLf & strErrMsg
                    MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.OnConnection:" & vbNewLine & strErrTitle & strErrDetail, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                ' Falls back to the Windows login name when no user record came back; this name is
                ' what Init receives below.
                AppSettings.BenutzerName = If(IsNothing(velvelorPasswd), Environment.UserName, velvelorPasswd.Name)

                ' The document-management interface is only created when IstModulAktiviert(1500)
                ' is true; otherwise DokuMan is not assigned here.
                If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then

                    Dim objDokumentenmanagement As Dokumentenmanagement.API.IDokumentenmanagement = DokumentenmanagementFactory.Create()
                    ' Init receives the SQL connection data read from calsavex.ini, the resolved
                    ' user name and number, and a fixed caller label; its result is checked
                    ' through LastError next.
                    objDokumentenmanagement.Init(AppSettings.DataAccess.Server,
                                                 AppSettings.DataAccess.User,
                                                 AppSettings.DataAccess.Password,
                                                 AppSettings.BenutzerName, AppSettings.BenutzerNr, "OneNote Add-In")
                    If Not String.IsNullOrEmpty(objDokumentenmanagement.LastError) Then
                        Dim strErrTitle As String = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                        Dim strErrDetail As String = vbCrLf & vbCrLf & "Details:" & vbCrLf & objDokumentenmanagement.LastError
                        MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.OnConnection:" & vbNewLine & strErrTitle & strErrDetail, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If

                    ' DokuMan is assigned only after Init left LastError empty, so a failed Init
                    ' never reaches AppSettings.
                    AppSettings.DokuMan = objDokumentenmanagement

                End If

            End If

            ' Reached only when no earlier Return happened. With no valid license the group stays
            ' hidden, but the settings are loaded and the note copy is still created through the
            ' Finally.
            AppSettings.AddInSichtbar = blnIstLizensiert

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.OnConnection:" & vbNewLine & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Loaded while OneNote already runs: OneNote then calls no OnStartupComplete.
            If connectMode = Extensibility.ext_ConnectMode.ext_cm_AfterStartup Then OnStartupComplete(custom)
        End Try

    End Sub

    ''' <summary>
    ''' Unload path: clears database access and drops the OneNote reference held in AppSettings.
    ''' </summary>
    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements IDTExtensibility2.OnDisconnection

        Try

            ' The check covers the case that no DataAccess was assigned, for example after
            ' GetAppSettings failed before creating it.
            If Not IsNothing(AppSettings.DataAccess) Then AppSettings.DataAccess.Clear()

            AppSettings.OneNoteApp = Nothing

            ' Forcing a collection lets runtime-callable wrappers that are no longer referenced be
            ' finalised now, which releases their COM references to OneNote sooner than waiting
            ' for a later collection.
            GC.Collect()

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.OnDisconnection:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Called by OneNote once its startup is complete, or by OnConnection on a late load.
    ''' NotizAnlegen returns at once when no FormularDatei was given but still signals the event
    ''' OnBeginShutdown waits on.
    ''' </summary>
    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements IDTExtensibility2.OnStartupComplete
        '*****************************************************************************
        '* Notiz-Kopie anlegen.                                                      *
        '*****************************************************************************

        NotizAnlegen(AppSettings.QuellDatei, AppSettings.NotizDatei)

    End Sub

#End Region

#Region "Ribbon-Button-Click-Methoden"

    ''' <summary>
    ''' Wird aufgerufen, wenn auf den AddIn-Button geklickt wird.
    ''' </summary>
    ''' <param name="control">IRibbonControl</param>
    ''' <remarks></remarks>
    Public Sub btnAdresseEinfuegen_Click(ByVal control As IRibbonControl)

        Try

            ' The control's Tag in the ribbon XML carries the address-type letter that
            ' GetAdressArt converts to the enum value.
            Dim adressArt As Classes.DataClasses.Adresse.EnumAdressArt = Classes.DataClasses.Adresse.GetAdressArt(control.Tag)
            ' The work runs on a new thread so the ribbon callback returns at once. STA is needed
            ' because the selection list uses WPF controls, and WPF windows require an STA thread.
            ' Exceptions on that thread are handled inside AdresseEinfuegen, not by this Try.
            Dim thr As Thread = New Thread(Sub() AdresseEinfuegen(adressArt))
            thr.SetApartmentState(ApartmentState.STA)
            thr.Start()

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.btnAdresseEinfuegen_Click: " & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub btnNotizSpeichern_Click(ByVal control As IRibbonControl)

        Try

            ' The Tag is the abbreviation NotizSpeichern switches on (P, R, A, I, K, L or S); any
            ' other value makes it throw on the worker thread, where its own Catch shows the
            ' message.
            Dim strKuerzel As String = control.Tag
            ' The Tag is copied into a local first, so the lambda captures a plain string rather
            ' than the COM control object.
            Dim thr As Thread = New Thread(Sub() NotizSpeichern(strKuerzel))
            thr.SetApartmentState(ApartmentState.STA)
            thr.Start()

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.btnNotizSpeichern_Click: " & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Wird aufgerufen, wenn auf den AddIn-Button geklickt wird.
    ''' </summary>
    ''' <param name="control">IRibbonControl</param>
    ''' <remarks></remarks>
    Public Sub btnBildEinfuegen_Click(ByVal control As IRibbonControl)

        Try

            Dim strInitDir As String = ""

            ' The button Id chooses the folder the file dialog opens in; the Ids are compared
            ' lower-cased.
            Select Case control.Id.ToLower
                Case "btnskizzeeinfuegen"
                    'Den vorgesehenen Pfad der Skizzen-Bibliothek im Server-Datenpfad holen.
                    strInitDir = Path.Combine(AppSettings.VelvelorPfadServer, "Bilder\Dachskizzen")
                Case "btnkundenbildeinfuegen"
                    'Den auf dem Server begonnen Doku-Pfad fortsetzen.
                    strInitDir = AppSettings.VelveLorDokuPfad.TrimEnd("\"c)
                    ' Example: VelveLorDokuPfad "X:\Doku\" and a subdirectory "Kunden\0042\" give
                    ' "X:\Doku\Kunden\0042\Bilder"; the TrimEnd calls prevent doubled backslashes.
                    strInitDir &= "\" & Classes.DataClasses.Adresse.GetDokuPathSubDir(AppSettings.KundenNr, AppSettings.AdressArt).TrimEnd("\"c)
                    strInitDir &= "\Bilder"
                Case "btnprojektbildeinfuegen"
                    'Den auf dem Server begonnen Doku-Pfad fortsetzen.
                    strInitDir = AppSettings.VelveLorDokuPfad.TrimEnd("\"c)
                    ' Same pattern with the project's subdirectory, which
                    ' Vormaske.GetDokuPathSubDir derives from project number, Reparatur flag,
                    ' customer number and address type.
                    strInitDir &= "\" & Classes.DataClasses.Vormaske.GetDokuPathSubDir(AppSettings.ProjektNr, AppSettings.Reparatur, AppSettings.KundenNr, AppSettings.AdressArt).TrimEnd("\"c)
                    strInitDir &= "\Bilder"
                Case Else
                    ' An unknown button Id ends in the Catch below, so no dialog thread is
                    ' started.
                    Throw New NotImplementedException("btnBildEinfuegen_Click(control As IRibbonControl == " & control.Id & ")")
            End Select

            '---------------------------------------------
            ' Das ausgewählte Verzeichnis sicherstellen.
            '---------------------------------------------
            FileHelper.CreateDirectory(strInitDir)
            ' The helper's outcome is checked on disk afterwards. If the folder is still missing,
            ' the user is told and the dialog falls back to the server root.
            If Not Directory.Exists(strInitDir) Then
                MessageBox.Show(AppSettings.OneNoteWin32Window, "Das folgende Datei-Verzeichnis konnte nicht angelegt werden." & vbNewLine & "Bitte stellen Sie sicher, dass Sie entsprechende Zugriffsrechte besitzen." & vbNewLine & vbNewLine & strInitDir, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                strInitDir = AppSettings.VelvelorPfadServer
            End If

            ' strInitDir is not changed after this point, so the captured value the thread sees is
            ' the final folder.
            Dim thr As Thread = New Thread(Sub() BildEinfuegen(strInitDir))
            thr.SetApartmentState(ApartmentState.STA)
            thr.Start()

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.btnBildEinfuegen_Click: " & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Wird aufgerufen, wenn auf den AddIn-Button 'Test' geklickt wird.
    ''' </summary>
    ''' <param name="control">IRibbonControl</param>
    ''' <remarks></remarks>
    Public Sub btnTest_Click(ByVal control As IRibbonControl)

        Try

            ' Fixed sample paths: the template file is copied to a target file and opened, running
            ' NotizAnlegen outside startup. The call also sets the event OnBeginShutdown waits on.
            Dim strNotizDateiPfad As String = "C:\Calvario\Programme\Velvelor\Dokumente\Kunden\0018049\Projekt\09030006\Journal\Quell.one"
            Dim strNotizDateiPfad2 As String = "C:\Calvario\Programme\Velvelor\Dokumente\Kunden\0018049\Projekt\09030006\Journal\Ziel1.one"
            NotizAnlegen(strNotizDateiPfad, strNotizDateiPfad2)

        Catch ex As COMException
            ' A COMException is shown with OneNoteHelper's text for its error code rather than the
            ' raw message; other exceptions fall to the next Catch.
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.btnTest_Click:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.btnTest_Click: " & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Wird aufgerufen, wenn auf den AddIn-Button 'Test2' geklickt wird.
    ''' </summary>
    ''' <param name="control">IRibbonControl</param>
    ''' <remarks></remarks>
    Public Sub btnTest2_Click(ByVal control As IRibbonControl)

        Try

            Dim strNotizDateiPfad As String = "C:\Calvario\Programme\Velvelor\Dokumente\Kunden\0018049\Projekt\09030006\Journal\Ziel1.one"
            ' Runs the shutdown cleanup against a fixed file. As in the real run, it resets and
            ' may set _NotizDateiLoeschungGeplant and may start the delayed file deletion.
            LeereNotizSeitenLoeschen(strNotizDateiPfad)

        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.btnTest2_Click:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.btnTest2_Click: " & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#End Region

#Region "Mnu-Notiz-Buttons: Visible"

    Public Function mnuNotizSpeichern_GetVisible(ByVal pControl As IRibbonControl) As Boolean

        ' The save menu is shown only when the add-in was started without a FormularDatei, that
        ' is, when no note copy is being managed in this session.
        Return String.IsNullOrEmpty(AppSettings.NotizDatei)

    End Function

#End Region

#Region "Private Methoden"

    ''' <summary>
    ''' Adresse auswählen.
    ''' </summary>
    ''' <returns>Adresse.</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function AdresseAuswaehlen(ByVal penuAdressArt As Classes.DataClasses.Adresse.EnumAdressArt) As Classes.DataClasses.Adresse

        ' Stays Nothing on a load error, on cancel and on any exception; callers treat Nothing as
        ' "nothing chosen".
        Dim adresse As Classes.DataClasses.Adresse = Nothing

        Try

            '-------------------
            ' Adressen ermitteln.
            '-------------------
            Dim strErrMsg As String = ""
            ' Loads every address of the requested type; problems are reported in strErrMsg.
            Dim lstAdressee As List(Of Classes.DataClasses.Adresse) = Classes.DataClasses.Adresse.GetAdressenListe(AppSettings.DataAccess, penuAdressArt, strErrMsg)
            ' Jet connections are released right after the read and before the error check, so
            ' they are closed on both paths.
            AppSettings.DataAccess.DisposeAllJETDBConnections()

            If Not String.IsNullOrEmpty(strErrMsg) Then
                MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Adresse.GetAdressenListe: " & vbNewLine & strErrMsg, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A load error ends the selection before the dialog is shown.
                Return adresse
            End If

            '----------------------------------------------
            ' Die Adresse über die Suchliste auswählen.
            '----------------------------------------------
            adresse = GetAdresseByFindList(lstAdressee, penuAdressArt)

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.AdresseAuswaehlen:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return adresse

    End Function

    ''' <summary>
    ''' Runs on its own STA thread from btnAdresseEinfuegen_Click. The user picks an address, and
    ''' its Anschrift text is placed as a new outline just below the current selection on the page
    ''' shown in OneNote's current window.
    ''' </summary>
    Private Sub AdresseEinfuegen(ByVal penuAdressArt As Classes.DataClasses.Adresse.EnumAdressArt)

        Try
            '*********************************
            ' Adressdaten in die aktuelle Seite einfügen.
            '*********************************

            Dim adresse As Classes.DataClasses.Adresse = AdresseAuswaehlen(penuAdressArt)

            ' Nothing means cancel or a load error; any error was already shown, so the page stays
            ' unchanged.
            If IsNothing(adresse) Then Exit Sub

            ' The page is taken from the current window when the dialog closes, not when the
            ' button was clicked.
            Dim strAktuelleSeiteId As String = AppSettings.OneNoteApp.Windows.CurrentWindow.CurrentPageId

            Dim strPageSelection As String = ""
            ' piSelection makes OneNote include selection information in the page XML, which
            ' GetSelection turns into a rectangle.
            AppSettings.OneNoteApp.GetPageContent(strAktuelleSeiteId, strPageSelection, PageInfo.piSelection, Classes.OneNote.OneNoteHelper.XMLSchema)

            Dim rectSelection As Rectangle = Classes.OneNote.OneNoteHelper.GetSelection(strPageSelection)
            Dim strAnschrift As String = adresse.GetAnschrift
            ' The text goes 10 units below the selection's top-left corner; for example a
            ' selection at X 120, Y 200 places the outline at 120, 210.
            Dim strText As String = Classes.OneNote.OneNoteHelper.CreateTextXML(strAnschrift, True, rectSelection.X, rectSelection.Y + 10, 0, 0)
            Dim xmlNewOutline As XElement = XElement.Parse(strText)
            ' A page element carrying only the page ID, with no dates, is built so that
            ' UpdatePageContent receives just the new outline to merge and the existing page
            ' content stays in place.
            strText = Classes.OneNote.OneNoteHelper.CreatePageXML(strAktuelleSeiteId, Nothing, Nothing)
            Dim xmlAktuelleSeite As XElement = XElement.Parse(strText)
            xmlAktuelleSeite.Add(xmlNewOutline)
            ' The OLE zero date passed next as the expected last-modified time turns off OneNote's
            ' conflict check, so the update is applied whatever the page's current modification
            ' time.
            strText = xmlAktuelleSeite.ToString

            '--------------------------------------------------
            ' Die aktuelle Seite mit dem Hinzugefügten Text speichern.
            '--------------------------------------------------
            'http://msdn.microsoft.com/en-us/library/office/jj890766(v=office.15).aspx
            'http://msdn.microsoft.com/en-us/library/office/bb966315%28v=office.14%29.aspx
            AppSettings.OneNoteApp.UpdatePageContent(strText, #12/30/1899#, Classes.OneNote.OneNoteHelper.XMLSchema, True)

        Catch ex As COMException
            ' COM errors are turned into readable text through OneNoteHelper.ErrorMessage using
            ' the error code.
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.AdresseEinfuegen:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.AdresseEinfuegen:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Erzeugt eine Kopie der Quell-Notiz.
    ''' </summary>
    ''' <param name="pstrQuellDatei"></param>
    ''' <param name="pstrNotizDatei"></param>
    ''' <remarks></remarks>
    Private Sub NotizAnlegen(ByVal pstrQuellDatei As String, ByVal pstrNotizDatei As String)

        ' Copies the template to the note path if needed and opens it as a section. This flag
        ' decides who signals _LockNoteCreationComplete: this method's Finally when no worker
        ' thread takes over, or SeitenDatumEinstellenAsync once its thread finishes.
        Dim blnWaitForCompleted As Boolean = False
        Try

            '--------------------------
            ' Existieren die Dateien?
            '--------------------------
            If String.IsNullOrEmpty(pstrNotizDatei) Then
                'Es gibt keine vorgegebene Notiz-Datei.
                Exit Sub
            End If

            ' Only a missing note file is created from the template; an existing one is reopened
            ' as it is, keeping earlier edits and page dates.
            Dim blnNotizExistiert As Boolean = File.Exists(pstrNotizDatei)
            If Not blnNotizExistiert Then
                ' Die Notiz als Kopie der Vorlage anlegen.
                Directory.CreateDirectory(Path.GetDirectoryName(pstrNotizDatei))
                ' File.Copy throws when pstrQuellDatei is empty or missing; the Catch shows the
                ' error and the Finally still releases the shutdown wait.
                File.Copy(pstrQuellDatei, pstrNotizDatei)
            End If

            '------------------------
            ' Die Notiz-Datei öffnen.
            '------------------------
            Dim strNotizSectionId As String = NotizDateiOeffnen(pstrNotizDatei)

            ' A file that already existed was dated in earlier sessions, so only a fresh copy is
            ' re-dated.
            If Not blnNotizExistiert Then
                '----------------------------------------------------------
                ' Das Änderungsdatum der Seiten auf 'jetzt' zurücksetzen.
                '----------------------------------------------------------
                blnWaitForCompleted = True
                ' The flag is set before this call, so the Finally below leaves the signal to the
                ' started thread.
                SeitenDatumEinstellenAsync(strNotizSectionId)
            End If

        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizAnlegen:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizAnlegen:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Reached on every exit path; the event is set here unless the worker thread now owns
            ' the signal.
            If Not blnWaitForCompleted Then
                _LockNoteCreationComplete.Set()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds the column layout for the address list, shows it as a single-selection dialog titled
    ''' by address type, and returns the chosen address, or Nothing on cancel or error.
    ''' </summary>
    Private Function GetAdresseByFindList(ByVal plisAdressee As List(Of Classes.DataClasses.Adresse), ByVal penuAdressArt As Classes.DataClasses.Adresse.EnumAdressArt) As Classes.DataClasses.Adresse

        Dim adresse As Classes.DataClasses.Adresse = Nothing

        Try
            'Die anzuzeigenden Spalten
            Dim lisColumnsToShow As List(Of FindListUserControl.FieldInfo) = New List(Of FindListUserControl.FieldInfo)
            ' Each entry pairs a FieldName with a header and a column width; all columns are
            ' read-only, sortable, visible and not filterable.
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "KundenNr", .Header = "Nr.", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Name1", .Header = "Name1", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 200})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Name2", .Header = "Name2", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            ' Name3 and Name4 are listed like the other columns but with a width of 0.
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Name3", .Header = "Name3", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 0})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Name4", .Header = "Name4", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 0})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Straße", .Header = "Straße", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Postfach", .Header = "Postfach", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "NKZ", .Header = "NKZ", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 30})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "PLZ1", .Header = "PLZ1", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Ort", .Header = "Ort", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Telefon1", .Header = "Telefon1", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Telefon2", .Header = "Telefon2", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Telefax", .Header = "Telefax", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Branche", .Header = "Branche", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Notizen", .Header = "Notizen", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 200})

            'Den Fenstertitel nach der Adressart bilden.
            Dim strAdressArt As String = ""
            ' Title prefix by address type; Manuell and any other value get no prefix. For example
            ' Lieferant gives "Lieferanten-Adresse auswählen", while Manuell gives plain "Adresse
            ' auswählen".
            Select Case penuAdressArt
                Case Classes.DataClasses.Adresse.EnumAdressArt.Kunde
                    strAdressArt = "Kunden-"
                Case Classes.DataClasses.Adresse.EnumAdressArt.Interessent
                    strAdressArt = "Interessenten-"
                Case Classes.DataClasses.Adresse.EnumAdressArt.Lieferant
                    strAdressArt = "Lieferanten-"
                Case Classes.DataClasses.Adresse.EnumAdressArt.Architekt
                    strAdressArt = "Architekten-"
                Case Classes.DataClasses.Adresse.EnumAdressArt.Sonstige
                    strAdressArt = "Sonstige "
            End Select
            Dim strWindowTitle As String = strAdressArt & "Adresse auswählen"
            'Alle vorhandenen Adressen in eine Liste eintragen.
            Dim lisItems As List(Of Object) = plisAdressee.OfType(Of Object)().ToList()

            ' When the list is for the same address type the add-in was started with, the current
            ' KundenNr is passed to ShowFindList in this position; for any other type an empty
            ' string is passed.
            Dim strAllowedValuesList As String
            strAllowedValuesList = If(penuAdressArt = AppSettings.AdressArt, AppSettings.KundenNr, "")

            ' ShowFindList takes the owner window as an Integer, hence the conversion of OneNote's
            ' window handle through IntPtr and ToInt32.
            Dim lisSelectedItems As List(Of Object) = FindList.ShowFindList(CType(AppSettings.OneNoteWindowHandle, IntPtr).ToInt32(),
                                                                                lisItems, lisColumnsToShow, strWindowTitle, System.Windows.Controls.SelectionMode.Single, False, strAllowedValuesList,
                                                                                "", 0, 0, False, False, "", Nothing, True)
            ' The list runs in single-selection mode, so only the first entry matters; an empty
            ' result, as after cancel, leaves adresse Nothing.
            If lisSelectedItems.Count > 0 Then adresse = CType(lisSelectedItems(0), Classes.DataClasses.Adresse)

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.GetAdresseByFindList:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Any exception has already been shown, and Nothing is returned in that case.
        Return adresse

    End Function

    ''' <summary>
    ''' Die globalen Parameter initialisieren.
    ''' </summary>
    ''' <param name="pOneNoteApp">Das OneNote-Application-Object</param>
    ''' <param name="pAddInInstance">Das AddIn-Instance-Object</param>
    ''' <returns>True, wenn die globalen Paramter korrekt initialisiert werden konnten.</returns>
    ''' <remarks>
    ''' Die Parameter werden aus einer temporären Parameter-Datei gelesen:
    ''' KundenNr      AdressArt (K/L/A/I/S) gefolgt von der Kunden-Nummer
    ''' ProjektNr     ProjektArt (P/R) gefolgt von der Projekt-Nummer
    ''' FormularDatei Pfad der Notiz-Datei
    ''' QuellDatei    Pfad der Vorlage
    ''' BenutzerNr    Benutzer-Nummer im WinArchivDMS
    ''' </remarks>
    Private Function GetAppSettings(ByVal pOneNoteApp As Object, ByVal pAddInInstance As Object) As Boolean

        ' Becomes True only after everything through the parameter file has succeeded; every Exit
        ' Function and every exception leave it False, which makes OnConnection stop before the
        ' license check.
        Dim bolErg As Boolean = False

        Try

            '--------------------------
            ' Alle globalen Parameter initialisieren.
            '--------------------------
            AppSettings.Clear()
            ' AppSettings.Clear runs before anything is assigned, so it cannot undo later values.
            ' Every later OneNote call in this class passes the schema set here.
            Classes.OneNote.OneNoteHelper.XMLSchema = Microsoft.Office.Interop.OneNote.XMLSchema.xs2010


            'Das OneNote-Application-Object holen.
            AppSettings.OneNoteApp = CType(pOneNoteApp, Microsoft.Office.Interop.OneNote.Application)

            '--------------------------
            ' Das AddIn-Instance-Object holen.
            '--------------------------
            AppSettings.AddInInstance = CType(pAddInInstance, COMAddIn)

            '*****************************************************************************
            '* Vor der Abfrage der Einstellungen:                                        *
            '* Die Einstellungen gegebenfalls aktualisieren.                             *
            '*****************************************************************************
            UpgradeMySettings()

            '--------------------------
            ' Den Pfad der AddIn-Datei ermitteln.
            '--------------------------
            AppSettings.AddInDateiPfad = System.Reflection.Assembly.GetExecutingAssembly.Location

            ' Das VelveLor-Verzeichnis ermitteln.
            Dim strVelvelorPfad As String = AppSettings.VelvelorPfadServer
            ' The search order is the stored setting, then the 32-bit registry view, then asking
            ' the user. A folder is only accepted if it contains calsavex.ini. The setting is only
            ' written when the stored value was not usable.
            If String.IsNullOrEmpty(strVelvelorPfad) OrElse Not File.Exists(Path.Combine(strVelvelorPfad, "calsavex.ini")) Then
                ' Second source after the stored setting: the path read through RegistryHelper's
                ' 32-bit variant from the local-machine key; it is accepted only if calsavex.ini
                ' exists in it.
                strVelvelorPfad = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Calvario\Pfade", "Velvelor", False)
                If String.IsNullOrEmpty(strVelvelorPfad) OrElse Not File.Exists(Path.Combine(strVelvelorPfad, "calsavex.ini")) Then
                    ' The folder dialog runs on a separate STA thread and Join blocks until it
                    ' closes. The lambda writes the chosen folder into strVelvelorPfad, which is
                    ' read only after Join.
                    Dim thr As Thread = New Thread(Sub() strVelvelorPfad = PathHelper.OpenFolderBrowser(CType(Nothing, IWin32Window),
                                                                                                       "C:\Calvario\Programme",
                                                                                                       False,
                                                                                                       "Velvelor wurde nicht gefunden." & vbNewLine & "Bitte wählen Sie den Velvelor-Ordner aus."))
                    thr.SetApartmentState(ApartmentState.STA)
                    thr.Start()
                    thr.Join()

                    ' An empty result means the dialog was cancelled; the function ends with False
                    ' and shows no message.
                    If String.IsNullOrEmpty(strVelvelorPfad) Then Exit Function
                    ' A chosen folder without calsavex.ini is rejected with a message instead of
                    ' being stored.
                    If Not File.Exists(Path.Combine(strVelvelorPfad, "calsavex.ini")) Then
                        MessageBox.Show("Fehler: Ungültiger Velvelor-Pfad." & vbNewLine & "Die folgende Datei wurde nicht gefunden:" & vbNewLine & Path.Combine(strVelvelorPfad, "calsavex.ini"), "CalvarioWordAddIn - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Function
                    End If
                End If
                ' Only a path found through the registry or the dialog is written back, with
                ' trailing backslashes removed; for example "X:\App\" becomes "X:\App", to which
                ' later code appends "\Daten" and "\Dokumente".
                AppSettings.VelvelorPfadServer = strVelvelorPfad.TrimEnd("\"c)
            End If

            '--------------------------------------
            ' Den Velvelor-Pfad auf dem Server für das aktuell verwendete VelveLor ermitteln.
            '--------------------------------------
            Dim strSQLDokuPath As String = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
            ' If SQLDokuPath is empty, the document root is "<Velvelor>\Dokumente". Otherwise it is
            ' the ini value without a trailing backslash.
            AppSettings.VelveLorDokuPfad = If(String.IsNullOrEmpty(strSQLDokuPath), AppSettings.VelvelorPfadServer & "\Dokumente", strSQLDokuPath.TrimEnd("\"c))

            '--------------------------
            ' Die SQL-Server-/-Datenbank-Einstellungen holen
            '--------------------------
            AppSettings.DataAccess = New DataAccess()
            With AppSettings.DataAccess

                '--------------------------
                ' Ermitteln welche Firma das neuste Update bekommen hat.
                '--------------------------
                Dim strLetzteFirma As String = IniFileHelper.ReadFromIni("Letzte_Firma", "Firma", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
                ' TryParse leaves FirmenNr at 0 when the ini value is missing or not a number.
                ' Together with the check below, a missing value, 0 or a negative number all
                ' become company 1, while "3" stays 3.
                Integer.TryParse(strLetzteFirma, .FirmenNr)
                If .FirmenNr <= 0 Then
                    .FirmenNr = 1
                End If

                ' Jet database folder; it is set even when an SQL server is configured.
                .DatabasePath = Path.Combine(AppSettings.VelvelorPfadServer, "Daten")
                ' Server, user and password come from the Version section of calsavex.ini, each
                ' defaulting to an empty string when the key is absent.
                .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
                .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
                .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))

                ' With no SQL server in calsavex.ini, the Jet database under "<Velvelor>\Daten" is
                ' used.
                .DBType = If(String.IsNullOrEmpty(.Server), DataAccess.EnumDBType.Jet, DataAccess.EnumDBType.Sql)

            End With

            '*****************************************************************************
            '* Die Parameter aus der Datei "RenneTiaCmdLineParams.txt" lesen.   *
            '*****************************************************************************
            Dim strCmdLineParamsDateiPfad As String = Path.Combine(PathHelper.GetTempPath, "RenneTiaCmdLineParams.txt")
            ' The parameter file is optional; without it none of the parameters below are assigned
            ' here.
            If File.Exists(strCmdLineParamsDateiPfad) Then
                Dim arrParamsLines As String() = File.ReadAllLines(strCmdLineParamsDateiPfad)
                ' The file is deleted right after reading, so each parameter set is used by one
                ' connection only; a later start without a fresh file gets no parameters.
                File.Delete(strCmdLineParamsDateiPfad)
                'In eine Params-Dictionary umformen.
                Dim dicParamsDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
                For iCnt As Integer = 0 To arrParamsLines.Length - 1
                    Dim strZeile As String = arrParamsLines(iCnt)
                    ' Each line is split at the first "=": "KundenNr=K4711" gives key "KundenNr"
                    ' and value "K4711", a value may itself contain "=", and a line without "="
                    ' becomes a key with an empty value. Keys compare case-insensitively.
                    Dim index As Integer = strZeile.IndexOf("=")
                    Dim key As String = If(index < 0, strZeile, strZeile.Substring(0, index))
                    Dim str As String = If(index < 0, "", strZeile.Substring(index + 1))
                    ' Add throws on a repeated key, ignoring case; two blank lines also count,
                    ' since both have the empty key. The Catch then reports the error and the
                    ' function returns False with the file already deleted.
                    dicParamsDictionary.Add(key, str)
                Next

                Dim strWert As String
                '-------------------------------------------
                ' Die Parameter auswerten.
                '-------------------------------------------
                If dicParamsDictionary.TryGetValue("KundenNr", strWert) Then
                    ' The first character is the address type and the rest is the number: "K4711"
                    ' passes "K" to GetAdressArt and gives KundenNr "4711". An empty value gives
                    ' KundenNr "".
                    AppSettings.AdressArt = Classes.DataClasses.Adresse.GetAdressArt(Left(strWert, 1))
                    AppSettings.KundenNr = Mid(strWert, 2)
                End If
                If dicParamsDictionary.TryGetValue("ProjektNr", strWert) Then
                    ' Only a leading "R" marks a repair: "R777" gives Reparatur True and ProjektNr
                    ' "777", while "P777" gives False and "777".
                    AppSettings.Reparatur = (Left(strWert, 1) = "R")
                    AppSettings.ProjektNr = Mid(strWert, 2)
                End If
                If dicParamsDictionary.TryGetValue("FormularDatei", strWert) Then
                    ' NotizDatei is the path of the note copy that NotizAnlegen creates and
                    ' OnBeginShutdown cleans up and uploads.
                    AppSettings.NotizDatei = strWert
                End If
                If dicParamsDictionary.TryGetValue("QuellDatei", strWert) Then
                    AppSettings.QuellDatei = strWert
                End If
                If dicParamsDictionary.TryGetValue("BenutzerNr", strWert) Then
                    ' A non-numeric BenutzerNr leaves the 0 that TryParse writes on failure.
                    Integer.TryParse(strWert, AppSettings.BenutzerNr)
                End If

            End If

            '-------------------------------
            ' Alles hat geklappt.
            '-------------------------------
            bolErg = True

        Catch ex As Exception

            '-------------------
            ' Die Fehlermeldung ausgeben.
            '-------------------
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.GetAppSettings:" & vbNewLine & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

        Return bolErg

    End Function

    ''' <summary>
    ''' Project counterpart of GetAdresseByFindList: the column header and title say "Reparatur" or
    ''' "Projekt" depending on the flag, and the chosen Vormaske is returned, or Nothing on cancel
    ''' or error.
    ''' </summary>
    Private Function GetProjektByFindList(ByVal plisProjekte As List(Of Classes.DataClasses.Vormaske), ByVal pbolReparatur As Boolean) As Classes.DataClasses.Vormaske

        Dim projekt As Classes.DataClasses.Vormaske = Nothing

        Try
            'Die anzuzeigenden Spalten
            Dim lisColumnsToShow As List(Of FindListUserControl.FieldInfo) = New List(Of FindListUserControl.FieldInfo)
            ' Example: with pbolReparatur True the first column header reads "Reparatur-Nr.",
            ' otherwise "Projekt-Nr.".
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Nr", .Header = If(pbolReparatur, "Reparatur", "Projekt") & "-Nr.", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Suchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 200})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "Status", .Header = "Status", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 100})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "HNr", .Header = "Kunden-Nr.", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "HName1", .Header = "K.Name", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 200})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "HName2", .Header = "K.Name2", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 200})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "HPLZ", .Header = "K.PLZ", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 45})
            lisColumnsToShow.Add(New FindListUserControl.FieldInfo With {.FieldName = "HOrt", .Header = "K.Ort", .IsReadOnly = True, .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 93})

            'Alle vorhandenen Projekte in eine Liste eintragen.
            Dim lisItems As List(Of Object) = plisProjekte.OfType(Of Object)().ToList()

            Dim strWindowTitle As String = If(pbolReparatur, "Reparatur", "Projekt") & " auswählen"

            ' Unlike the address list, an empty string is passed in the position where the address
            ' list passes the KundenNr.
            Dim lisSelectedItems As List(Of Object) = FindList.ShowFindList(CType(AppSettings.OneNoteWindowHandle, IntPtr).ToInt32(),
                                                                                lisItems, lisColumnsToShow, strWindowTitle, System.Windows.Controls.SelectionMode.Single, False, "",
                                                                                "", 0, 0, False, False, "", Nothing, True)
            ' The list runs in single-selection mode, so only the first selected project is used.
            If lisSelectedItems.Count > 0 Then projekt = CType(lisSelectedItems(0), Classes.DataClasses.Vormaske)

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.GetProjektByFindList:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return projekt

    End Function

    ''' <summary>
    ''' Entfernt die überflüssigen Seiten.
    ''' </summary>
    ''' <param name="pstrNotizDateiPfad">Der Pfad zur Notiz-Datei.</param>
    ''' <remarks></remarks>
    Private Sub LeereNotizSeitenLoeschen(ByVal pstrNotizDateiPfad As String)

        ' Reset first so the flag reflects only this run. It ends True only when every page was
        ' removed and the file deletion was started, which makes OnBeginShutdown skip uploading a
        ' file that is about to disappear.
        _NotizDateiLoeschungGeplant = False
        Try
            ' With no file on disk there is nothing to clean, and the flag stays False.
            If Not File.Exists(pstrNotizDateiPfad) Then
                Exit Sub
            End If

            '--------------------------------------
            ' Die Section-ID des übergebenen Notizbuchpfades holen.
            '--------------------------------------
            Dim strNotizSectionName As String = Path.GetFileNameWithoutExtension(pstrNotizDateiPfad)
            Dim strNotizSectionsXML As String = ""
            ' The section is looked up by name across all notebooks: starting GetHierarchy at
            ' Nothing with hsSections lists every section, and a path ending in "Notiz.one" is
            ' searched for as section "Notiz".
            AppSettings.OneNoteApp.GetHierarchy(Nothing, HierarchyScope.hsSections, strNotizSectionsXML, Classes.OneNote.OneNoteHelper.XMLSchema)
            Dim strNotizSectionId As String = Classes.OneNote.OneNoteHelper.GetSectionIdByName(strNotizSectionsXML, strNotizSectionName)
            ' If no section of that name is open, nothing is deleted and the flag stays False.
            If Not String.IsNullOrEmpty(strNotizSectionId) Then
                Dim strNotizSectionXML As String = ""
                AppSettings.OneNoteApp.GetHierarchy(strNotizSectionId, HierarchyScope.hsPages, strNotizSectionXML, Classes.OneNote.OneNoteHelper.XMLSchema)
                Dim lisNotizSeiten As List(Of XElement) = Classes.OneNote.OneNoteHelper.GetSectionPages(strNotizSectionXML)

                For Each seite As XElement In lisNotizSeiten
                    Dim strSeite As String = seite.ToString
                    ' Only pages that GetIsPageNew reports as new are removed. The final True asks
                    ' DeleteHierarchy to delete them permanently rather than move them to the
                    ' notebook's recycle bin.
                    If Classes.OneNote.OneNoteHelper.GetIsPageNew(strSeite) Then
                        Dim strPageId As String = Classes.OneNote.OneNoteHelper.GetID(strSeite)
                        AppSettings.OneNoteApp.DeleteHierarchy(strPageId, #12/30/1899#, True)
                    End If
                Next

                '----------------------------------------------------------------------------------
                ' Wenn nun kein Inhalt mehr ist, wird die Notizbuch-Datei gelöscht.
                '----------------------------------------------------------------------------------
                AppSettings.OneNoteApp.GetHierarchy(strNotizSectionId, HierarchyScope.hsPages, strNotizSectionXML, Classes.OneNote.OneNoteHelper.XMLSchema)
                ' The page list is fetched again after the deletions, because the earlier XML
                ' still lists the removed pages; zero remaining pages means the section is empty.
                lisNotizSeiten = Classes.OneNote.OneNoteHelper.GetSectionPages(strNotizSectionXML)
                If lisNotizSeiten.Count <= 0 Then
                    _NotizDateiLoeschungGeplant = True
                    ' The fresh section XML, not just an ID, is passed on, because the deletion
                    ' reads both the section ID and the file path from it.
                    NotizDateiLoeschenAsync(strNotizSectionXML)
                End If

            End If

        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.LeereNotizSeitenLoeschen:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.LeereNotizSeitenLoeschen:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Projekt auswählen.
    ''' </summary>
    ''' <returns>Projekt.</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function ProjektAuswaehlen(ByVal pbolReparatur As Boolean) As Classes.DataClasses.Vormaske

        Dim projekt As Classes.DataClasses.Vormaske = Nothing

        Try

            '-------------------
            ' Projekte ermitteln.
            '-------------------
            Dim strErrMsg As String = ""
            ' Loads repairs or normal projects depending on the flag. Jet connections are released
            ' before the error check, so they are closed on both paths.
            Dim lstProjekte As List(Of Classes.DataClasses.Vormaske) = Classes.DataClasses.Vormaske.GetVormaskeListe(AppSettings.DataAccess, pbolReparatur, strErrMsg)
            AppSettings.DataAccess.DisposeAllJETDBConnections()

            If Not String.IsNullOrEmpty(strErrMsg) Then
                MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Vormaske.GetVormaskeListe: " & vbNewLine & strErrMsg, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' A load error returns Nothing without showing the selection dialog.
                Return projekt
            End If

            '----------------------------------------------
            ' Das Projekt über die Suchliste auswählen.
            '----------------------------------------------
            projekt = GetProjektByFindList(lstProjekte, pbolReparatur)

        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.ProjektAuswaehlen:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return projekt

    End Function

    ''' <summary>
    ''' Löscht die übergebenen Notiz-Datei.
    ''' </summary>
    ''' <param name="pstrSectionXML">Die Notiz-Datei.</param>
    ''' <remarks>
    ''' Es dauert, bis Dateien aus der Sektionsverwaltung automatisch gelöscht werden.
    ''' Daher wird die Datei-Löschung explizit ausgeführt.
    ''' </remarks>
    Private Sub NotizDateiLoeschenAsync(ByVal pstrSectionXML As String)

        Try
            '----------------------------
            ' Die Sektions-ID ermitteln.
            '----------------------------
            Dim strNotizSectionId As String = Classes.OneNote.OneNoteHelper.GetID(pstrSectionXML)

            'Synchronisation des Inhaltsverzeichnisses einleiten.
            AppSettings.OneNoteApp.SyncHierarchy(strNotizSectionId)

            ' The file is deleted on a separate thread after a one-second pause following
            ' SyncHierarchy, so the shutdown path that called this does not block on the delay.
            Dim objThread As New Thread(Sub()
                                            Try
                                                '-----------------------------------------
                                                ' Warten, bis der Ordner verschwunden ist.
                                                '-----------------------------------------
                                                Thread.Sleep(1000)
                                                '-----------------------------------------
                                                ' Den vollen Pfad der Seite holen.
                                                '-----------------------------------------
                                                Dim strSectionFilePath As String = Classes.OneNote.OneNoteHelper.GetFilePath(pstrSectionXML)
                                                ' The read-only attribute is cleared first because
                                                ' File.Delete refuses to delete read-only files.
                                                FileHelper.SetFileAttributeReadOnly(strSectionFilePath, False)
                                                File.Delete(strSectionFilePath)

                                            Catch ex As COMException
                                                ' Errors on this thread are shown from the thread
                                                ' itself; nothing reports back to the caller, and
                                                ' _NotizDateiLoeschungGeplant stays True either way.
                                                MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiLoeschenAsync:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            Catch ex As Exception
                                                MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiLoeschenAsync:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End Try
                                        End Sub)
            ' The thread is started and not waited for; this method returns right after
            ' SyncHierarchy.
            objThread.Start()

        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiLoeschenAsync:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiLoeschenAsync:" & vbNewLine & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Öffnet die übergebene Notiz-Datei.
    ''' </summary>
    ''' <param name="pstrDateiPfad">Der Pfad zur Notiz-Datei.</param>
    ''' <returns>Die Hierarchy-Id des geöffneten Notizbuchs.</returns>
    ''' <remarks></remarks>
    Private Function NotizDateiOeffnen(ByVal pstrDateiPfad As String) As String

        Dim strErg As String = ""

        Try
            Dim strHierarchyId As String = ""
            ' With cftSection, OpenHierarchy opens the .one file as a section, creating it if it
            ' does not exist, and returns its ID; NavigateTo then shows it in OneNote.
            AppSettings.OneNoteApp.OpenHierarchy(pstrDateiPfad, "", strHierarchyId, CreateFileType.cftSection)
            AppSettings.OneNoteApp.NavigateTo(strHierarchyId, "", False)
            strErg = strHierarchyId
        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiOeffnen:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiOeffnen:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Returns "" on any error. NotizAnlegen passes the result on to
        ' SeitenDatumEinstellenAsync, while NotizSpeichern ignores it.
        Return strErg

    End Function

    ''' <summary>
    ''' Speichert die übergebene Notiz-Kopie.
    ''' </summary>
    ''' <param name="pstrDateiPfad">Der Pfad zur geplanten Notiz-Kopie.</param>
    ''' <param name="pstrHierarchyId">Die Hierarchy-ID der Notiz-Kopie.</param>
    ''' <returns>Der Pfad zur gespeicherten Notiz-Kopie.</returns>
    ''' <remarks></remarks>
    Private Function NotizDateiSpeichern(ByVal pstrDateiPfad As String, ByVal pstrHierarchyId As String) As String

        Dim strErg As String = ""

        Try
            '------------------------------------
            ' Sicherstellen, dass die Datei nicht vorhanden ist.
            '------------------------------------
            Dim strNotizDateiPfad As String = PathHelper.CreateUniqueFilePath(pstrDateiPfad)
            ' The directory is created from the returned path, not the requested one, and that
            ' returned path is what the caller receives.
            Directory.CreateDirectory(Path.GetDirectoryName(strNotizDateiPfad))

            ' Publish writes the page with ID pstrHierarchyId into a new file in OneNote's own
            ' format; the source page is not removed by this call.
            AppSettings.OneNoteApp.Publish(pstrHierarchyId, strNotizDateiPfad, PublishFormat.pfOneNote, "")
            strErg = strNotizDateiPfad

        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiSpeichern:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizDateiSpeichern:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' "" signals failure; NotizSpeichern detects it because File.Exists("") is False.
        Return strErg

    End Function

    ''' <summary>
    ''' Setzt das Änderungsdatum der Seiten auf 'jetzt'.
    ''' </summary>
    ''' <param name="pstrSectionId">Id der Sektion, in der sich die Seiten befinden.</param>
    ''' <remarks>
    ''' Das Änderungdatum von geklonten Seiten ist immer gleich dem Erzeugungsdatum der Seite.
    ''' Das wird in dieser Methode angepasst.
    ''' </remarks>
    Private Sub SeitenDatumEinstellenAsync(ByVal pstrSectionId As String)

        Try
            ' Runs on a thread so NotizAnlegen, and with it OnStartupComplete, returns at once;
            ' the pause comes right after the copied section was opened and before its pages are
            ' read.
            Dim thr As New Thread(Sub()
                                      Try
                                          '-----------------------------------------
                                          ' Kurz warten.
                                          '-----------------------------------------
                                          Thread.Sleep(1000)
                                          Dim strSeitenAttributeXML As String = ""
                                          '---------------------------
                                          ' Die IDs der Seiten holen.
                                          '---------------------------
                                          AppSettings.OneNoteApp.GetHierarchy(pstrSectionId, HierarchyScope.hsPages, strSeitenAttributeXML, Classes.OneNote.OneNoteHelper.XMLSchema)
                                          ' The page list of the section is read in one call, and
                                          ' each entry supplies the page ID below.
                                          Dim lisSeiteIds As List(Of XElement) = Classes.OneNote.OneNoteHelper.GetSectionPages(strSeitenAttributeXML)
                                          '----------------------------------
                                          ' Das Datum der Seiten aktualisieren.
                                          '----------------------------------
                                          Dim dtmDatumJetzt As Date = Date.Now
                                          ' All pages get the same timestamp, taken once before
                                          ' the loop; each page is updated with a page element
                                          ' that carries only its ID and the two dates.
                                          For Each seite As XElement In lisSeiteIds
                                              Dim strPageId As String = Classes.OneNote.OneNoteHelper.GetID(seite.ToString())
                                              Dim strText As String = Classes.OneNote.OneNoteHelper.CreatePageXML(strPageId, dtmDatumJetzt, dtmDatumJetzt)
                                              ' The OLE zero date again turns off the
                                              ' last-modified check; the last argument is False
                                              ' here, while the two inserts elsewhere in this
                                              ' class pass True.
                                              AppSettings.OneNoteApp.UpdatePageContent(strText, #12/30/1899#, Classes.OneNote.OneNoteHelper.XMLSchema, False)
                                          Next

                                      Catch ex As COMException
                                          MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.SeitenDatumEinstellenAsync:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                      Catch ex As Exception
                                          MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.SeitenDatumEinstellenAsync:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                      Finally
                                          '------------
                                          ' Fertig.
                                          '------------
                                          _LockNoteCreationComplete.Set()
                                      End Try

                                  End Sub)
            thr.Start()
        Catch ex As Exception
            ' If the thread cannot even be started, the event is set here so the shutdown wait is
            ' not left waiting for a thread that never ran.
            _LockNoteCreationComplete.Set()
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.SeitenDatumEinstellenAsync:" & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on its own STA thread from btnBildEinfuegen_Click. The user picks an image file
    ''' starting in pstrDir, and the image is inserted 10 units below the current selection on the
    ''' current page, using the same page-XML merge as AdresseEinfuegen.
    ''' </summary>
    Private Sub BildEinfuegen(ByVal pstrDir As String)

        Try
            ' Filter entries are description|pattern pairs; the first pair, covering bmp, jpg and
            ' png together, is the one listed first in the dialog.
            Dim filesFilter As String = "Bild Dateien|*.bmp;*.jpg;*.png|BMP Dateien|*.bmp|JPG Dateien|*.jpg|PNG Dateien|*.png|Alle Dateien|*.*"
            Dim pastrFiles As String() = PathHelper.OpenFileBrowser(AppSettings.OneNoteWin32Window, pstrDir, "Bild auswählen", filesFilter, False)

            ' An empty array means the dialog was cancelled; only the first file is used.
            If pastrFiles.Count <= 0 Then Exit Sub

            'Das Bild als Image laden.
            Dim image As Drawing.Image = Drawing.Image.FromFile(pastrFiles(0))

            'Den Selektions-Bereich der aktuellen Seite ermitteln.
            Dim strAktuelleSeiteId As String = AppSettings.OneNoteApp.Windows.CurrentWindow.CurrentPageId
            Dim strPageSelection As String = ""
            ' As in AdresseEinfuegen, piSelection adds the selection information from which
            ' GetSelection builds the anchor rectangle.
            AppSettings.OneNoteApp.GetPageContent(strAktuelleSeiteId, strPageSelection, PageInfo.piSelection, Classes.OneNote.OneNoteHelper.XMLSchema)
            Dim rectSelection As Rectangle = Classes.OneNote.OneNoteHelper.GetSelection(strPageSelection)

            'Das Bild in die aktuelle Seite einfügen.
            Dim strText As String = Classes.OneNote.OneNoteHelper.CreateImageXML(image, True, rectSelection.X, rectSelection.Y + 10, 0, 0)
            ' The image is disposed as soon as its XML exists, which releases the lock
            ' Image.FromFile keeps on the chosen file.
            image.Dispose()
            Dim xmlNewOutline As XElement = XElement.Parse(strText)
            ' A page element carrying only the page ID receives the new image outline, so
            ' UpdatePageContent merges it without touching the rest of the page.
            strText = Classes.OneNote.OneNoteHelper.CreatePageXML(strAktuelleSeiteId, Nothing, Nothing)
            Dim xmlAktuelleSeite As XElement = XElement.Parse(strText)
            xmlAktuelleSeite.Add(xmlNewOutline)
            strText = xmlAktuelleSeite.ToString

            '--------------------------------------------------
            ' Die aktuelle Seite mit dem hinzugefügten Bild speichern.
            '--------------------------------------------------
            'http://msdn.microsoft.com/en-us/library/office/jj890766(v=office.15).aspx
            'http://msdn.microsoft.com/en-us/library/office/bb966315%28v=office.14%29.aspx
            AppSettings.OneNoteApp.UpdatePageContent(strText, #12/30/1899#, Classes.OneNote.OneNoteHelper.XMLSchema, True)

        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.BildEinfuegen:" & vbCrLf & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.BildEinfuegen: " & vbCrLf & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on its own STA thread. It asks for a project or address according to the abbreviation,
    ''' publishes the current page into a new .one file under that record's Journal folder, opens
    ''' the file, deletes the original page unless GetIsOpenSectionsNotebook matches, and registers
    ''' the file with the document-management interface when licensed.
    ''' </summary>
    Private Sub NotizSpeichern(ByVal pstrKuerzel As String)

        Try

            Dim strCurrentPageId As String = AppSettings.OneNoteApp.Windows.CurrentWindow.CurrentPageId
            Dim strCurrentNotebookId As String = AppSettings.OneNoteApp.Windows.CurrentWindow.CurrentNotebookId

            'Object zur Ermittlung der zugehörigen Notizbücher erzeugen.
            Dim strNotizbücherXML As String = ""
            ' The current notebook's own XML is read first; it decides at the end whether the
            ' source page may be deleted.
            AppSettings.OneNoteApp.GetHierarchy(strCurrentNotebookId, HierarchyScope.hsSelf, strNotizbücherXML, Classes.OneNote.OneNoteHelper.XMLSchema)

            ' Without a current page there is nothing to publish, so the method stops before any
            ' dialog.
            If String.IsNullOrEmpty(strCurrentPageId) Then
                MessageBox.Show(AppSettings.OneNoteWin32Window, "Keine Seite zum Speichern ausgewählt.", "Notiz speichern", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            Dim strNummer As String = ""
            Dim strDokuPath As String = ""
            Dim strHNr As String = ""
            Dim strPrefix As String = ""

            'Dialog zum Auswählen der Anschrift / Projekt aufrufen.
            Dim projekt As Classes.DataClasses.Vormaske
            Dim adresse As Classes.DataClasses.Adresse
            ' P and R choose from projects, R meaning repairs; A, I, K, L and S choose an address
            ' of the matching type. Any other abbreviation throws into the Catch below.
            Select Case pstrKuerzel
                Case "P", "R"
                    projekt = ProjektAuswaehlen(pstrKuerzel = "R")
                    If IsNothing(projekt) Then Exit Sub

                    strNummer = projekt.Nr
                    strDokuPath = projekt.GetDokuPathSubDir
                    strHNr = projekt.HNr
                    ' For projects the archive prefix is the letter plus the number, for example
                    ' "R" and Nr "777" give "R777"; strHNr takes the project's HNr.
                    strPrefix = pstrKuerzel & projekt.Nr
                Case "A", "I", "K", "L", "S"
                    adresse = AdresseAuswaehlen(Classes.DataClasses.Adresse.GetAdressArt(pstrKuerzel))
                    If IsNothing(adresse) Then Exit Sub

                    strNummer = adresse.KundenNr
                    strDokuPath = adresse.GetDokuPathSubDir
                    ' For addresses the type letter is kept in front of the number, for example
                    ' "L" and "4711" give "L4711", so the archive call below can route the number
                    ' by its first letter; no project prefix is sent.
                    strHNr = pstrKuerzel & adresse.KundenNr
                    strPrefix = ""
                Case Else
                    Throw New ArgumentException("Ungültiger Wert für Funktions-Parameter pstrKuerzel: " & pstrKuerzel, "pstrKuerzel")
            End Select

            '****************************************************
            '* Die ursprüngliche Seite muss später gelöscht werden.
            '****************************************************

            'Die Notiz-Kopie erzeugen.
            Dim strNotizZielPfad As String = AppSettings.VelveLorDokuPfad.TrimEnd("\"c) & "\" & strDokuPath.TrimEnd("\"c) & "\Journal"
            ' The file name is the company number padded to three digits, the abbreviation, the
            ' record number and a timestamp of day, month, year, hours, minutes and seconds; for
            ' example FirmenNr 2, "L" and "4711" give "002_L4711_", then the timestamp and ".one".
            ' The "yyy" part prints a four-digit year in full.
            Dim strNotizDatei As String = AppSettings.DataAccess.FirmenNr.ToString("000") & "_" & pstrKuerzel & strNummer & "_" & Date.Now.ToString("ddMMyyyHHmmss") & ".one"
            Dim strNotizZielDateiPfad As String = Path.Combine(strNotizZielPfad, strNotizDatei)

            ' The requested path is replaced by whatever NotizDateiSpeichern returns, which is ""
            ' on failure.
            strNotizZielDateiPfad = NotizDateiSpeichern(strNotizZielDateiPfad, strCurrentPageId)

            ' A failed publish also ends here, since File.Exists("") is False. On success the file
            ' is reopened, and the source page is deleted without the permanent flag unless
            ' GetIsOpenSectionsNotebook matched the notebook read at the start.
            If Not File.Exists(strNotizZielDateiPfad) Then
                MessageBox.Show(AppSettings.OneNoteWin32Window, "Die Seite konnte nicht gespeichert werden.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            '---------------------------------------
            ' Das notizbuch wieder öffnen.
            '---------------------------------------
            NotizDateiOeffnen(strNotizZielDateiPfad)

            '---------------------------------------
            ' Die ursprüngliche Seite löschen.
            '---------------------------------------
            If Not Classes.OneNote.OneNoteHelper.GetIsOpenSectionsNotebook(strNotizbücherXML) Then
                'Seite nur löschen, wenn die Quelle nicht das geöffnete Notizbuch ist.
                AppSettings.OneNoteApp.DeleteHierarchy(strCurrentPageId, #12/30/1899#, False)
            End If

            '---------------------------------------
            ' Den Datenbank-Eintrag anlegen, wenn Dokumentenmanagement lizenziert ist.
            '---------------------------------------
            If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then

                '*****************************************************************************
                '* Das One-File nach WinArchivDMS kopieren.                                  *
                '*****************************************************************************
                AppSettings.DokuMan.DokumentHinzufuegen(AppSettings.DataAccess.FirmenNr,
                                                        strNotizZielDateiPfad,
                                                        "I50", "Dokument aus OneNote Add-In", "Notiz", "",
                                                        strPrefix,
                                        If(Left(strHNr, 1) = "K", Mid(strHNr, 2), ""),
                                        If(Left(strHNr, 1) = "L", Mid(strHNr, 2), ""),
                                        If(Left(strHNr, 1) = "A", Mid(strHNr, 2), ""),
                                        If(Left(strHNr, 1) = "I", Mid(strHNr, 2), ""),
                                        If(Left(strHNr, 1) = "S", Mid(strHNr, 2), ""),
                                        "", "", Nothing, "", "", "", "", "")

                ' The archive call above routes strHNr by its first letter: "L4711" fills only the
                ' supplier slot with "4711", and a project's HNr lands in whichever slot its first
                ' letter selects. The outcome is read from LastError only.
                If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                    MessageBox.Show(AppSettings.OneNoteWin32Window, "Das Dokument konnte nicht in WinArchivDMS gespeichert werden." & vbNewLine & vbNewLine & "Details:" & vbNewLine & AppSettings.DokuMan.LastError, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            End If

        Catch ex As COMException
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizSpeichern:" & vbNewLine & Classes.OneNote.OneNoteHelper.ErrorMessage(ex.ErrorCode), "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            MessageBox.Show(AppSettings.OneNoteWin32Window, "Fehler in Connect.NotizSpeichern: " & vbNewLine & ex.Message, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Carries user settings over from a previous version: while UpgradeNewRelease is True, Upgrade
    ''' copies the earlier version's user settings, and saving the flag as False makes this happen
    ''' once per new version.
    ''' </summary>
    Private Sub UpgradeMySettings()
        Try
            Dim Conf = My.Settings
            If Conf.UpgradeNewRelease Then
                Conf.Upgrade()
                Conf.UpgradeNewRelease = False
                Conf.Save()
            End If

            Conf = Nothing

        Catch ex As Exception
            ' The error is only reported; GetAppSettings carries on with the settings as they are.
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "RenneTia - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

End Class
