' Serves as the COM add-in entry point for Word. On connection it finds the server folder through
' its calsavex.ini, builds the data access and checks the license, and that outcome decides
' whether the ribbon group is shown. The ribbon callbacks then put an address block, data fields
' or a picture at the current selection as named form fields or mail merge fields. The save action
' stores the active document as .docx and records it as an activity and, when that module is
' licensed, in the document management archive. Shared state lives in AppSettings (Word
' application, data access, current firm, user, customer and project) and in the lazily created
' document management object. The address, picture, save and user-field actions first call
' FirmenAnmeldung, so a firm and a user are set before they query the database.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Data.Repositories
Imports Common.VB.ExtensionMethods
Imports Classes
Imports DMS = Dokumentenmanagement.API
Imports Extensibility
Imports GalaSoft.MvvmLight.Messaging
Imports Microsoft.Office
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports Telerik.Windows.Input.Touch

<Runtime.InteropServices.Guid("01A95CE8-C4C9-458A-B06C-63EDEADED376"), Runtime.InteropServices.ProgId("PelbeRel.Connect")> _
Partial Public Class Connect
  Implements IDTExtensibility2, IRibbonExtensibility

  ''' <summary>
  ''' Cached document management object, created on first use by DokuMan. FirmenAuswahl sets it back
  ''' to Nothing, so the next access initialises a new one with the newly chosen user.
  ''' </summary>
  Private _DokuMan As DMS.IDokumentenmanagement = Nothing


#Region "Eigenschaften"

  ''' <summary>
  ''' Creates and initialises the document management object on first access, with the server
  ''' credentials from the data access and the current user's name and number. The field is only
  ''' assigned after Init reports no LastError. A failed initialisation throws and leaves the field
  ''' Nothing, so the next access tries again instead of reusing a broken object.
  ''' </summary>
  Private ReadOnly Property DokuMan As DMS.IDokumentenmanagement
    Get
      If IsNothing(_DokuMan) Then
        Dim objDokuMan As DMS.IDokumentenmanagement = DMS.DokumentenmanagementFactory.Create()
        objDokuMan.Init(AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password,
                      AppSettings.WDBenutzer.Name, AppSettings.WDBenutzer.Nummer, "Word Add-In")
        If Not String.IsNullOrEmpty(objDokuMan.LastError) Then
          Throw New Exception("Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden." & vbNewLine & vbNewLine & _
                              objDokuMan.LastError)
        End If
        _DokuMan = objDokuMan
      End If
      Return _DokuMan
    End Get
  End Property

#End Region
#Region "Funktionen"

  ''' <summary>
  ''' Ribbon image callback. It matches the requested name without regard to case, so "Save.PNG" and
  ''' "save.png" give the same resource. The resource is written into a memory stream and a Bitmap
  ''' is built from that stream. An unknown name leaves the stream empty, and building the Bitmap
  ''' then throws. That exception is caught and shown, and Nothing is returned.
  ''' </summary>
  Public Function customUI_LoadImage(pstrImageName As String) As Drawing.Bitmap

    Dim bmImage As Drawing.Bitmap = Nothing

    Try

      ' The stream is not disposed here, because a Bitmap built from a stream needs that stream
      ' for as long as the Bitmap lives.
      Dim objMemoryStream As New MemoryStream()

      Select Case pstrImageName.ToLower()
        Case "cad_32.png" : My.Resources.cad_32.Save(objMemoryStream, Drawing.Imaging.ImageFormat.Png)
        Case "codexlogo.png" : My.Resources.CodexLogo.Save(objMemoryStream, Drawing.Imaging.ImageFormat.Png)
        Case "save.png" : My.Resources.save.Save(objMemoryStream, Drawing.Imaging.ImageFormat.Png)
        Case "text_large.ico" : My.Resources.Text_Large.Save(objMemoryStream)
        Case "fieldinsert.png" : My.Resources.FieldInsert.Save(objMemoryStream, Drawing.Imaging.ImageFormat.Png)

      End Select

      bmImage = New Drawing.Bitmap(objMemoryStream)

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    Return bmImage

  End Function

  ''' <summary>
  ''' Returns the same ribbon XML resource whatever RibbonID is asked for.
  ''' </summary>
  Public Function GetCustomUI(ByVal RibbonID As String) As String Implements IRibbonExtensibility.GetCustomUI

    Return My.Resources.CustomUI

  End Function

  ''' <summary>
  ''' Ribbon visibility callback for the add-in's group. AddInAnzeigen is only written by
  ''' OnConnection after the settings load succeeded, and then holds the license result.
  ''' </summary>
  Public Function GroupCodex_GetVisible(control As IRibbonControl) As Boolean

    Return AppSettings.AddInAnzeigen

  End Function

  Public Sub OnAddInsUpdate(ByRef custom As Array) Implements IDTExtensibility2.OnAddInsUpdate

  End Sub

  Public Sub OnBeginShutdown(ByRef custom As Array) Implements IDTExtensibility2.OnBeginShutdown

  End Sub

  ''' <summary>
  ''' Connection order: load the settings and the data access, then check the license and read its
  ''' modules, then publish the result. The ribbon group and the module checks in the save action
  ''' depend on what is stored here. When GetAppSettings fails, the license is never checked and
  ''' neither value is written.
  ''' </summary>
  Public Sub OnConnection(ByVal application As Object, ByVal connectMode As ext_ConnectMode, ByVal addInInst As Object, ByRef custom As Array) Implements IDTExtensibility2.OnConnection

    Try

      Telerik.Windows.Input.Touch.TouchManager.IsTouchEnabled = False

      If GetAppSettings(application, addInInst) Then

        ' The license file lives under the machine's program data folder, and the data path is the
        ' Daten subfolder of the server path that GetAppSettings has just set.
        Dim strLizenzDatei As String = PathHelper.GetProgramDataDirectory() & "\Codex\Client\WinLizenzierung"
        Dim strDatenPfadServer As String = AppSettings.VelvelorPfadServer & "\Daten"
        Dim objLizenzierung As LIC_Check_Interfaces.ILizenzierung = Nothing
        Dim blnValid As Boolean = Lizenzierung.LizenzPruefung(strLizenzDatei, strDatenPfadServer, AppSettings.DataAccess.Server, AppSettings.DataAccess.Password, AppSettings.DataAccess.User, 800, objLizenzierung)

        ' A license only counts as valid if the license data can also be read without an error. A
        ' read error turns blnValid back to False, so the ribbon group stays hidden.
        If blnValid Then
          objLizenzierung.LizenzenEinlesen()
          If Not String.IsNullOrEmpty(objLizenzierung.LastError) Then
            MessageBox.Show("Fehler beim Einlesen der Lizenz-Informationen" & vbNewLine & vbNewLine & objLizenzierung.LastError, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            blnValid = False
          End If
        End If

        ' objLizenzierung is stored even when the check failed. The save action calls
        ' IstModulAktiviert on it without testing for Nothing.
        AppSettings.Lizenzierung = objLizenzierung
        AppSettings.AddInAnzeigen = blnValid

      End If

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  Public Sub OnDisconnection(ByVal RemoveMode As ext_DisconnectMode, ByRef custom As Array) Implements IDTExtensibility2.OnDisconnection

  End Sub

  Public Sub OnStartupComplete(ByRef custom As Array) Implements IDTExtensibility2.OnStartupComplete

  End Sub

  Public Sub Evt_btnTest_Click(control As IRibbonControl)

  End Sub

  ''' <summary>
  ''' The control tag has the form "group;flag". For example, "K;1" means address group "K" in
  ''' update mode, and "MA;0" means a staff address in insert mode. A tag without a second part, or
  ''' with a second part that is not a number, throws, and the outer Catch reports it.
  ''' </summary>
  Public Sub Evt_btnAdresseEinfuegen_Click(control As IRibbonControl)

    Try

      Dim strTagData() As String = control.Tag.Split(";")
      Dim adrgruppe As String = strTagData(0)
      Dim bolIstAdresseAktualisieren As Boolean = (CInt(strTagData(1)) = 1)

      Dim wordDoc As Word.Document = AppSettings.WordApp.ActiveDocument
      ' The comparison with "MA" is ordinal and case-sensitive, so "ma" is treated as an ordinary
      ' address group.
      Dim bolIstAdressGruppeMA As Boolean = String.Equals(adrgruppe, "MA")

      ' Only insert mode warns. It warns when mail merge fields exist and when form fields exist,
      ' because a further insert adds another address block rather than replacing the old one.
      ' Update mode rewrites existing fields and asks nothing.
      If Not bolIstAdresseAktualisieren Then
        If wordDoc.MailMerge.Fields.Count > 0 Then
          If MessageBox.Show("Nach Seriendruck werden Adressen nicht korrekt angezeigt (Programm neu starten) !" & vbNewLine & vbNewLine &
                             "Wollen Sie fortfahren?", "PelbeRel - Seriendruckfelder vorhanden", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) <> DialogResult.OK Then
            Exit Sub
          End If
        End If
        If wordDoc.FormFields.Count > 0 Then
          If MessageBox.Show("Soll eine weitere Adresse eingefügt werden?", "PelbeRel - Adresse überschreiben", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) <> DialogResult.OK Then
            Exit Sub
          End If
        End If
      End If

      ' A valid firm and user must be set before the selection dialogs read the database. If the
      ' login fails or is cancelled, nothing is changed.
      If Not FirmenAnmeldung() Then Exit Sub

      Dim objAdresse As Data.Entities.Adresse = Nothing
      Dim objKontaktperson As Data.Entities.Ansprechpartner = Nothing

      ' A staff member is copied into a new Adresse so that the rest of the method can treat both
      ' kinds alike. Only the address branch can supply a contact person; objKontaktperson is used
      ' only if it is set after the selection.
      If bolIstAdressGruppeMA Then
        Dim objMitarbeiter As Data.Entities.Mitarbeiter = AuswahlService.MitarbeiterAuswaehlen(AppSettings.DataAccess, "")
        If Not IsNothing(objMitarbeiter) Then
          objAdresse = New Data.Entities.Adresse()
          MitarbeiterAdresseMapper.Map(objMitarbeiter, objAdresse)
        End If
      Else
        Dim adrgrp As Data.Entities.EnumAdressgruppe = Data.Entities.Adresse.GetAdressgruppe(adrgruppe)
        objAdresse = AuswahlService.AdresseAuswaehlen(AppSettings.DataAccess, adrgrp, "", True, objKontaktperson)
      End If

      If IsNothing(objAdresse) Then Exit Sub

      ' The options dialog can change InsertPhoneDataField and InsertFaxDataField, which
      ' AdresseEinfuegen reads, so it must run before that call. Update mode never shows it.
      If Not bolIstAdresseAktualisieren And AppSettings.AskForAddressOptions Then
        AdressEinfuegeOptionenAbfragen(bolIstAdressGruppeMA)
      End If

      ' The repository is filled from the public instance properties declared directly on the
      ' entity classes. The insert and update steps take their field names and results from this
      ' repository.
      Dim objDataFieldsRep As New DataFieldsRepository()

      objDataFieldsRep.InsertAddressData(objAdresse.AsDictionary(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public))

      If Not IsNothing(objKontaktperson) Then
        objDataFieldsRep.InsertContactPersonData(objKontaktperson.AsDictionary(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public))
      End If

      If bolIstAdresseAktualisieren Then
        AdresseAktualisieren(objDataFieldsRep)
      Else
        AdresseEinfuegen(objDataFieldsRep, bolIstAdressGruppeMA)
      End If

      ' The chosen address becomes the current customer only after the document has been written.
      AppSettings.SetKundenNr(objAdresse.Adressgruppe, objAdresse.KundenNr, bolIstAdressGruppeMA)

      ' A current project is kept only if it belongs to the chosen address. For example, a project
      ' of customer K/1000 is cleared when address K/1001 is chosen, and it is always cleared for
      ' a staff address. If the project cannot be loaded, the method returns with the project left
      ' as it was.
      If Not String.IsNullOrEmpty(AppSettings.ProjektNr) Then
        Dim strMsg As String = ""
        Dim objVormaske As Data.Entities.IVormaske
        If AppSettings.Reparatur Then
          Dim rep As New RepVormaskeRepository(AppSettings.DataAccess)
          objVormaske = rep.GetByRepNr(AppSettings.ProjektNr, strMsg)
        Else
          Dim rep As New PrjVormaskeRepository(AppSettings.DataAccess)
          objVormaske = rep.GetByPrjNr(AppSettings.ProjektNr, strMsg)
        End If
        If Not String.IsNullOrEmpty(strMsg) Then
          MessageBox.Show("Fehler beim Laden des " & If(AppSettings.Reparatur, "Reparatur-", "") & "Projekts " & AppSettings.ProjektNr & " aus der Datenbank" & vbNewLine & strMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
          Exit Sub
        End If
        ' OrElse makes sure objVormaske is not read when it is Nothing. A missing project is also
        ' cleared.
        If IsNothing(objVormaske) OrElse (objVormaske.Adressgruppe <> objAdresse.Adressgruppe Or objVormaske.KundenNr <> objAdresse.KundenNr Or bolIstAdressGruppeMA) Then
          AppSettings.SetProjektNr(False, "")
        End If
      End If

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' The control tag chooses where the picture comes from: "P" or "R" a project or repair project,
  ''' "A", "I", "K", "L" or "S" an address group, and "MA" a staff member. The chosen record fixes
  ''' the starting folder of the file dialog, and also which database table supplies the picture's
  ''' notes.
  ''' </summary>
  Public Sub Evt_btnBildEinfuegen_Click(control As IRibbonControl)

    Try

      If Not FirmenAnmeldung() Then Exit Sub

      Dim strKdDokuSubPathBasis As String = ""
      Dim bolIstKdDoku_Adresse As Boolean = False
      Dim bolIstKdDoku_Projekt As Boolean = False
      Dim bolIstKdDoku_Mitarbeiter As Boolean = False
      ' Despite its name, this variable carries the value used to preselect in whichever dialog is
      ' shown. That is a project number, a customer number or a staff number.
      Dim strProjektNr As String = ""

      Select Case control.Tag 'Adressgruppe oder Mitarbeiter ?

        Case "P", "R"

          Dim intReparatur As Boolean = (control.Tag = "R")

          ' The current project is preselected only when its repair flag matches the button. A
          ' repair project is never offered in the plain project dialog.
          If intReparatur = AppSettings.Reparatur Then strProjektNr = AppSettings.ProjektNr

          Dim objProjekt As Data.Entities.IVormaske = AuswahlService.ProjektAuswaehlen(AppSettings.DataAccess, intReparatur, strProjektNr)
          If IsNothing(objProjekt) Then Exit Sub

          strKdDokuSubPathBasis = DokuPathHelper.GetAuftragDokuPathSubDir(objProjekt.PrjRepNr, objProjekt.IstReparatur, objProjekt.KundenNr, objProjekt.Adressgruppe)
          bolIstKdDoku_Projekt = True

        Case "A", "I", "K", "L", "S"

          Dim adrgrp As Data.Entities.EnumAdressgruppe = Data.Entities.Adresse.GetAdressgruppe(control.Tag)
          ' The current customer is preselected only when it belongs to the same address group as
          ' the button.
          If adrgrp = AppSettings.AdressArt Then strProjektNr = AppSettings.KundenNr

          Dim objKontakt As Data.Entities.Adresse = AuswahlService.AdresseAuswaehlen(AppSettings.DataAccess, adrgrp, strProjektNr, False, Nothing)
          If IsNothing(objKontakt) Then Exit Sub

          strKdDokuSubPathBasis = DokuPathHelper.GetAdresseDokuPathSubDir(objKontakt.KundenNr, objKontakt.Adressgruppe)
          bolIstKdDoku_Adresse = True

        Case "MA"

          ' IstMitarbeiterAdresse shows that the current KundenNr is a staff number, so it is only
          ' used for preselection in that case.
          strProjektNr = If(AppSettings.IstMitarbeiterAdresse, AppSettings.KundenNr, "")

          Dim objMA As Data.Entities.Mitarbeiter = AuswahlService.MitarbeiterAuswaehlen(AppSettings.DataAccess, strProjektNr)
          If IsNothing(objMA) Then Exit Sub

          strKdDokuSubPathBasis = DokuPathHelper.GetMitarbDokuPathSubDir(objMA.Nummer)
          bolIstKdDoku_Mitarbeiter = True

        Case Else

          ' Any other tag is a ribbon setup error. The exception is caught and shown below.
          Throw New NotImplementedException("btnBildEinfuegen_Click(control As IRibbonControl == " & control.Id & ")")

      End Select

      Dim strFilePath = AppSettings.VelveLorDokuPfad.TrimEnd("\") + "\" + strKdDokuSubPathBasis.TrimEnd("\") + "\Bilder"
      FileHelper.CreateDirectory(strFilePath)
      ' If the folder cannot be created, the dialog opens at the document root instead and the
      ' action goes on.
      If Not Directory.Exists(strFilePath) Then
        MessageBox.Show("Das folgende Datei-Verzeichnis konnte nicht angelegt werden." & vbNewLine & "Bitte stellen Sie sicher, dass Sie entsprechende Zugriffsrechte besitzen." & vbNewLine & vbNewLine & strFilePath, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        strFilePath = AppSettings.VelveLorDokuPfad
      End If

      Dim strFilter As String =
        "Bild Dateien|*.bmp;*.jpg;*.png|BMP Dateien|*.bmp|JPG Dateien|*.jpg|PNG Dateien|*.png|Alle Dateien|*.*"

      Dim strSelectedFiles() As String = PathHelper.OpenFileBrowser(strFilePath, "Bild auswählen", strFilter, False)

      ' Cancelling the file dialog gives no selected file and ends the action. Only the first
      ' selected file is used.
      If strSelectedFiles.Count <= 0 Then Exit Sub

      Dim strFile As String = strSelectedFiles(0)
      Dim strImgTitle As String = ""
      Dim strErrMsg As String = ""

      ' For an address source, the group is found again from the chosen file's own path by looking
      ' for a "\<group folder>\" segment. The file may have been picked from a folder of another
      ' group. Manuell acts as the "not found" value, so a file outside every group folder, or
      ' inside the Manuell folder, gets no notes title.
      If bolIstKdDoku_Adresse Then

        Dim adressgruppe As Data.Entities.EnumAdressgruppe = Data.Entities.EnumAdressgruppe.Manuell

        For Each adrgrp As Data.Entities.EnumAdressgruppe In [Enum].GetValues(GetType(Data.Entities.EnumAdressgruppe))
          If strFile.Contains("\" & DokuPathHelper.GetAdresseDokuFolderName(adrgrp) & "\") Then
            adressgruppe = adrgrp
            Exit For
          End If
        Next

        If adressgruppe <> Data.Entities.EnumAdressgruppe.Manuell Then

          ' A database error is reported but does not stop the insert; the picture then goes in
          ' without notes. The first matching record supplies the notes.
          Dim bilder As List(Of DataClasses.AdresseBild) = DataClasses.AdresseBild.GetBilderListeByDateiname(AppSettings.DataAccess, adressgruppe, strFile, strErrMsg)

          If Not String.IsNullOrEmpty(strErrMsg) Then
            MessageBox.Show("Fehler beim Laden der Bilddaten aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
          End If

          If bilder.Count > 0 Then strImgTitle = bilder(0).Notizen

        End If

      End If

      If bolIstKdDoku_Projekt Then

        ' A file counts as from a repair project when its path contains the repair folder name.
        ' Any other path is looked up as a normal project.
        Dim bolIstReparaturProjekt As Boolean = strFile.Contains("\" & DokuPathHelper.GetAuftragDokuFolderName(True) & "\")
        Dim bilder As List(Of DataClasses.VormaskeBild) = DataClasses.VormaskeBild.GetBilderListeByDateiname(AppSettings.DataAccess, bolIstReparaturProjekt, strFile, strErrMsg)

        If Not String.IsNullOrEmpty(strErrMsg) Then
          MessageBox.Show("Fehler beim Laden der Bilddaten aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        If bilder.Count > 0 Then strImgTitle = bilder(0).Notizen

      End If

      ' Staff pictures never get notes.
      If bolIstKdDoku_Mitarbeiter Then strImgTitle = ""

      BildEinfuegen(strFile, strImgTitle)

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Saves the active document through a dialog that chooses address, project, folder, file name
  ''' and keywords. It then updates the current customer and project, saves as .docx, records an
  ''' activity for non-staff addresses, and archives a copy when that module is licensed. The
  ''' Finally block closes the JET connections on every exit, including the early Exit Sub paths.
  ''' </summary>
  Public Sub Evt_btnDocSpeichern_Click(control As IRibbonControl)

    Try

      If Not FirmenAnmeldung() Then Exit Sub

      Dim objViewModel As New Classes.ViewModels.DocSpeichernViewModel(AppSettings.DataAccess, AppSettings.VelveLorDokuPfad, AppSettings.KundenNr, AppSettings.AdressArt, AppSettings.ProjektNr, AppSettings.Reparatur, AppSettings.WordApp.ActiveDocument.Path, AppSettings.WordApp.ActiveDocument.Name, AppSettings.IstMitarbeiterAdresse)

      Dim objDocSpeichernWnd As New Windows.DocSpeichern()
      objDocSpeichernWnd.DataContext = objViewModel
      If objDocSpeichernWnd.ShowDialog() <> True Then Exit Sub

      ' The target folder must exist before any state changes; otherwise the action stops with the
      ' customer and project left as they were.
      FileHelper.CreateDirectory(objViewModel.DateiPfad)
      If Not Directory.Exists(objViewModel.DateiPfad) Then
        MessageBox.Show("Das folgende Datei-Verzeichnis konnte nicht angelegt werden." & vbNewLine & "Bitte stellen Sie sicher, dass Sie entsprechende Zugriffsrechte besitzen." & vbNewLine & vbNewLine & objViewModel.DateiPfad, "Fehlermeldung...", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Sub
      End If

      AppSettings.SetKundenNr(objViewModel.Adresse.Adressgruppe, objViewModel.Adresse.KundenNr, objViewModel.IstMitarbeiterAdresse)

      ' A project RecordNr of zero or below means no project was chosen, so the current project is
      ' cleared.
      If objViewModel.Projekt.RecordNr > 0 Then
        AppSettings.SetProjektNr(objViewModel.Projekt.IstReparatur, objViewModel.Projekt.PrjRepNr)
      Else
        AppSettings.SetProjektNr(False, "")
      End If

      Dim strFileName As String = Path.Combine(objViewModel.DateiPfad, objViewModel.DateiName)

      ' The .docx extension is added unless it is already there, in any case. For example, "Brief"
      ' becomes "Brief.docx" and "Brief.DOCX" stays unchanged.
      If Not strFileName.EndsWith(".docx", StringComparison.InvariantCultureIgnoreCase) Then strFileName &= ".docx"

      AppSettings.WordApp.ActiveDocument.SaveAs2(strFileName, FileFormat:=Word.WdSaveFormat.wdFormatXMLDocument)

      If Not objViewModel.IstMitarbeiterAdresse Then

        ' At most one of strPrjNr and strPrjNrRep is set. For example, repair project 42 gives
        ' strPrjNrRep = "42" and strPrjNr = Nothing, and with no project both are Nothing.
        Dim bolIstReparaturProjekt As Boolean = (objViewModel.Projekt.RecordNr > 0 AndAlso objViewModel.Projekt.IstReparatur)

        Dim strKdArt As String = Data.Entities.Adresse.GetAdressKuerzel(objViewModel.Adresse.Adressgruppe)
        Dim strKdNr As String = objViewModel.Adresse.KundenNr
        Dim strPrjNr As String = If(objViewModel.Projekt.RecordNr > 0 AndAlso Not bolIstReparaturProjekt, objViewModel.Projekt.PrjRepNr, Nothing)
        Dim strPrjNrRep As String = If(objViewModel.Projekt.RecordNr > 0 AndAlso bolIstReparaturProjekt, objViewModel.Projekt.PrjRepNr, Nothing)

        Dim objTAT As New DataClasses.Tat_Taetigkeiten()
        Dim strErrMsg As String = ""
        ' The existing activity is looked up by file name together with the address and project
        ' keys. If one is found, its RecordNr is above zero and it is updated below, so saving the
        ' same file again does not create a second activity.
        objTAT.ReadFromDB(AppSettings.DataAccess, strFileName, strKdArt, strKdNr, strPrjNr, strPrjNrRep, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then
          MessageBox.Show("Fehler beim Lesen der Tätigkeit aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
          Exit Sub
        End If
        objTAT.KundenNr = strKdNr
        objTAT.KundenArt = strKdArt
        ' The activity stores the address as three lines: name, street, and postcode with town.
        objTAT.KundenAdr = objViewModel.Adresse.Name1 & vbNewLine &
                           objViewModel.Adresse.Straße & vbNewLine &
                           objViewModel.Adresse.PLZ1 & " " & objViewModel.Adresse.Ort
        objTAT.Datum = Date.Today
        ' The time is stored as the fixed base date plus the current time of day, so only its time
        ' part carries information; the day is kept in Datum.
        objTAT.Uhrzeit = New Date(1899, 12, 30) + Date.Now.TimeOfDay
        objTAT.Titel = "Brief"
        ' The activity text is "Word: <full path>", followed by ";<keywords>" when keywords were
        ' entered.
        objTAT.Tätigkeit = "Word: " & strFileName
        If Not String.IsNullOrEmpty(objViewModel.Schlagworte) Then
          objTAT.Tätigkeit &= ";" & objViewModel.Schlagworte
        End If
        objTAT.ReparaturNr = strPrjNrRep
        objTAT.ReparaturSuchwort = If(objViewModel.Projekt.RecordNr > 0 AndAlso bolIstReparaturProjekt, objViewModel.Projekt.Suchbegriff, Nothing)
        objTAT.ProjektNr = strPrjNr
        objTAT.ProjektSuchwort = If(objViewModel.Projekt.RecordNr > 0 AndAlso Not bolIstReparaturProjekt, objViewModel.Projekt.Suchbegriff, Nothing)
        objTAT.Mitarbeiter = AppSettings.WDBenutzer.Name
        If objTAT.RecordNr > 0 Then
          '--- Aktualisieren ---
          objTAT.UpdateInDB(AppSettings.DataAccess, strErrMsg)
          If Not String.IsNullOrEmpty(strErrMsg) Then
            MessageBox.Show("Fehler beim Aktualisieren der Tätigkeit in die Datenbank" & vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
          End If
        Else
          '--- Einfügen ---
          objTAT.InsertToDB(AppSettings.DataAccess, strErrMsg)
          If Not String.IsNullOrEmpty(strErrMsg) Then
            MessageBox.Show("Fehler beim Einfügen der Tätigkeit in die Datenbank" & vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
          End If
        End If

      End If

      ' WinArchivDMS
      If AppSettings.Lizenzierung.IstModulAktiviert(EnumModul.WinArchiv) Then

        Dim strDokuName As String = Path.GetFileName(strFileName)
        Dim strDokuTitel = "Brief " & Path.GetFileNameWithoutExtension(strDokuName)

        ' The archive receives a copy from the add-in's temp folder under a unique name, so an
        ' earlier copy with the same name is not overwritten. GetAppSettings empties that folder
        ' on each connection.
        Dim strFilePath As String = AppSettings.AddInTempPfad & "\" & strDokuName
        strFilePath = PathHelper.CreateUniqueFilePath(strFilePath)

        File.Copy(strFileName, strFilePath)

        ' Line breaks in the keywords become single spaces. For example, "a" CrLf "b" Lf "c" gives
        ' "a b c". The project key is "R" or "P" followed by the number. The address number goes
        ' into exactly one of six slots, chosen by its group or by the staff flag; any other group
        ' fills none of them.
        DokuMan.DokumentHinzufuegen(AppSettings.WDFirma.RecordNr, strFilePath, "I56", strDokuTitel, objViewModel.Schlagworte.Replace(vbNewLine, vbCr).Replace(vbLf, vbCr).Replace(vbCr, " "), "",
                                    If(objViewModel.Projekt.RecordNr > 0, If(objViewModel.Projekt.IstReparatur, "R" & objViewModel.Projekt.PrjRepNr, "P" & objViewModel.Projekt.PrjRepNr), ""),
                                    If(Not objViewModel.IstMitarbeiterAdresse And objViewModel.Adresse.Adressgruppe = Data.Entities.EnumAdressgruppe.Kunde, objViewModel.Adresse.KundenNr, ""),
                                    If(Not objViewModel.IstMitarbeiterAdresse And objViewModel.Adresse.Adressgruppe = Data.Entities.EnumAdressgruppe.Lieferant, objViewModel.Adresse.KundenNr, ""),
                                    If(Not objViewModel.IstMitarbeiterAdresse And objViewModel.Adresse.Adressgruppe = Data.Entities.EnumAdressgruppe.Architekt, objViewModel.Adresse.KundenNr, ""),
                                    If(Not objViewModel.IstMitarbeiterAdresse And objViewModel.Adresse.Adressgruppe = Data.Entities.EnumAdressgruppe.Interessent, objViewModel.Adresse.KundenNr, ""),
                                    If(Not objViewModel.IstMitarbeiterAdresse And objViewModel.Adresse.Adressgruppe = Data.Entities.EnumAdressgruppe.Sonstige, objViewModel.Adresse.KundenNr, ""),
                                    If(objViewModel.IstMitarbeiterAdresse, objViewModel.Adresse.KundenNr, ""),
                                    AppSettings.WDBenutzer.Name, Date.Now, strDokuName, "", "", "", "")

        ' DokuMan returns the cached object here, so LastError belongs to the call just made.
        If Not String.IsNullOrEmpty(DokuMan.LastError) Then
          MessageBox.Show("Fehler beim Speichern des Dokuments in WinArchivDMS" & vbNewLine & vbNewLine & _
                          DokuMan.LastError, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

      End If

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Finally
      Try
        ' Runs on success, on early exit and after an error alike. It has its own Try, so a
        ' failure while closing is reported separately and does not hide the earlier outcome.
        AppSettings.DataAccess.DisposeAllJETDBConnections()
      Catch ex As Exception
        MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
    End Try

  End Sub

  ''' <summary>
  ''' The result of FirmenAuswahl is not needed here; a cancelled dialog simply leaves the firm and
  ''' user as they were.
  ''' </summary>
  Public Sub Evt_btnFirmenAuswahl_Click(control As IRibbonControl)

    Try

      FirmenAuswahl()

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Shows the major, minor and build parts of the assembly version (for example "2.5.13"), the
  ''' database type and the current firm, user, customer and project.
  ''' </summary>
  Public Sub Evt_btnInfo_Click(control As IRibbonControl)

    Try

      Dim strInfo As String = "PelbeRel" & vbNewLine & vbNewLine
      strInfo &= "Version: " & My.Application.Info.Version.Major.ToString() & "." & My.Application.Info.Version.Minor.ToString() & "." & My.Application.Info.Version.Build.ToString() & vbNewLine
      ' An empty SQL server entry in calsavex.ini leads to JET.
      strInfo &= "Datenbanktyp: " & If(AppSettings.DataAccess.DBType = DataAccess.EnumDBType.SQL, "SQL-Server", "JET / MS-Access") & vbNewLine & vbNewLine
      strInfo &= "Firma: " & AppSettings.WDFirma.Firmenname & vbNewLine
      strInfo &= "Benutzer: " & AppSettings.WDBenutzer.Name & vbNewLine
      strInfo &= "Kunden-Nr.: " & AppSettings.KundenNr & vbNewLine
      strInfo &= "Projekt-Nr.: " & AppSettings.ProjektNr
      MessageBox.Show(strInfo, "PelbeRel - Informationen", MessageBoxButtons.OK, MessageBoxIcon.Information)

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' The four options are copied into the view model and only written back when the dialog closes
  ''' with OK.
  ''' </summary>
  Public Sub Evt_btnOptionen_Click(control As IRibbonControl)

    Try

      Dim objWnd As New Windows.Konfiguration()
      Dim objViewModel As New Classes.ViewModels.KonfigurationViewModel()
      objViewModel.AskForAddressOptions = AppSettings.AskForAddressOptions
      objViewModel.InsertPhoneDataField = AppSettings.InsertPhoneDataField
      objViewModel.InsertFaxDataField = AppSettings.InsertFaxDataField
      objViewModel.InsertImageNotes = AppSettings.InsertImageNotes
      objWnd.DataContext = objViewModel

      If objWnd.ShowDialog() = True Then
        AppSettings.AskForAddressOptions = objViewModel.AskForAddressOptions
        AppSettings.InsertPhoneDataField = objViewModel.InsertPhoneDataField
        AppSettings.InsertFaxDataField = objViewModel.InsertFaxDataField
        AppSettings.InsertImageNotes = objViewModel.InsertImageNotes
      End If

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Mail merge fields only carry a name, so no login and no data are needed. The repository is
  ''' passed on empty.
  ''' </summary>
  Public Sub Evt_btnSeriendruckFelderEinfuegen_Click(control As IRibbonControl)

    Try

      Dim objDataFieldsRep As New DataFieldsRepository()
      DatenfelderEinfuegen(objDataFieldsRep, DataField.EnumDataFieldType.MailMergeField)

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Form fields show their values at once, so the current user's data is loaded into the
  ''' repository first, which needs a valid login.
  ''' </summary>
  Public Sub Evt_btnSonstigeDatenfelderEinfuegen_Click(control As IRibbonControl)

    Try

      If Not FirmenAnmeldung() Then Exit Sub

      Dim objDataFieldsRep As New DataFieldsRepository()
      objDataFieldsRep.InsertWDUserData(AppSettings.WDBenutzer.AsDictionary(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public))

      DatenfelderEinfuegen(objDataFieldsRep, DataField.EnumDataFieldType.FormField)

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Stores the line break choice as soon as it changes in the open selection window, so the next
  ''' window starts with the same setting.
  ''' </summary>
  Public Sub Evt_DataFieldsSelectionViewModel_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    Try

      Dim objViewModel As Classes.ViewModels.DatenFeldAuswahlViewModel = sender

      If String.Equals(e.PropertyName, "Linebreak", StringComparison.InvariantCultureIgnoreCase) Then
        AppSettings.InsertLinebreaks = objViewModel.Linebreak
      End If

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Called through the messenger when the selection window reports its choice. Each field is
  ''' inserted in list order at the moving selection, because DatenfeldEinfuegen leaves the cursor
  ''' after the field it adds.
  ''' </summary>
  Public Sub Msg_DataFieldsSelectionViewModel_DataFieldsSelectedMessage(pMsg As Messages.DataFieldsSelectedMessage)

    Try

      For Each objField As DataField In pMsg.DataFieldsList
        DatenfeldEinfuegen(objField)
      Next

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Writes the address block at the cursor as named text form fields. The layout is: salutation;
  ''' Name1 with an optional right-aligned phone; optional Name2; optional contact; street; optional
  ''' NKZ, then postcode and town on one line; three empty lines; letter salutation. The fax, when
  ''' wanted, is written once, at the end of the first of the Name2, contact and street lines that
  ''' is written.
  ''' </summary>
  Private Sub AdresseEinfuegen(pDataFieldsRep As DataFieldsRepository, pbolIstMitarbeiterAdresse As Boolean)

    Try

      Dim wordDoc As Word.Document = AppSettings.WordApp.ActiveDocument
      Dim wordSel As Word.Selection = AppSettings.WordApp.Selection
      Dim objFormField As Word.FormField = Nothing
      Dim objField As DataField
      Dim strName As String
      Dim strResult As String
      ' Staff addresses never get a fax field. This flag is passed by reference and cleared after
      ' the first use.
      Dim bolTelefaxChkValue As Boolean = Not pbolIstMitarbeiterAdresse And AppSettings.InsertFaxDataField

      ' Collapsing to the start means the block goes in before any selected text instead of
      ' replacing it.
      wordSel.Collapse(Word.WdCollapseDirection.wdCollapseStart)

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Adressanrede)
      strName = objField.Name
      strResult = objField.Result
      ' Each field is added at the selection and then named and filled. The names are what
      ' AdresseAktualisieren later searches for.
      objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
      objFormField.Name = strName
      objFormField.Result = strResult
      wordSel.TypeParagraph()

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Name1)
      strName = objField.Name
      strResult = objField.Result
      objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
      objFormField.Name = strName
      objFormField.Result = strResult
      ' The phone goes after a tab at a right-aligned tab stop on the right margin, so it sits
      ' flush right on the Name1 line. It gets the prefix "Tel.: " only when it is not empty; for
      ' example, "0123" becomes "Tel.: 0123".
      If AppSettings.InsertPhoneDataField Then
        TabRechterRandSetzen()
        wordSel.TypeText("" & vbTab)
        objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Telefon1)
        strName = objField.Name
        strResult = objField.Result
        objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
        objFormField.Name = strName
        objFormField.Result = strResult
        If objFormField.Result <> "" Then objFormField.Result = "Tel.: " & objFormField.Result
      End If
      wordSel.TypeParagraph()

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Name2)
      strName = objField.Name
      strResult = objField.Result
      ' Name2 is skipped when it is Nothing or empty, so no empty line is left.
      If Not String.IsNullOrEmpty(strResult) Then
        objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
        objFormField.Name = strName
        objFormField.Result = strResult
        TelefaxPrüfenUndInAdresseSchreiben(pDataFieldsRep, bolTelefaxChkValue)
        wordSel.TypeParagraph()
      End If

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Ansprech)
      strName = objField.Name
      strResult = objField.Result
      ' The contact line is skipped only when its result is Nothing; an empty string still adds a
      ' line.
      If Not IsNothing(strResult) Then
        objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
        objFormField.Name = strName
        objFormField.Result = strResult
        TelefaxPrüfenUndInAdresseSchreiben(pDataFieldsRep, bolTelefaxChkValue)
        wordSel.TypeParagraph()
      End If

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.StraßeOderPostfach)
      strName = objField.Name
      strResult = objField.Result
      objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
      objFormField.Name = strName
      objFormField.Result = strResult
      TelefaxPrüfenUndInAdresseSchreiben(pDataFieldsRep, bolTelefaxChkValue)
      wordSel.TypeParagraph()

      ' NKZ is written only when it is not blank after trimming; a Nothing result counts as blank.
      ' A space separates it from the postcode.
      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.NKZ)
      If Len(Trim(objField.Result)) > 0 Then
        strName = objField.Name
        strResult = objField.Result
        objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
        objFormField.Name = strName
        objFormField.Result = strResult
        ' Setting the text to a space and collapsing to the end puts the cursor after that space,
        ' ready for the next field on the same line.
        wordSel.Text = " "
        wordSel.Collapse(Word.WdCollapseDirection.wdCollapseEnd)
      End If

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.PLZ)
      strName = objField.Name
      strResult = objField.Result
      objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
      objFormField.Name = strName
      objFormField.Result = strResult
      wordSel.Text = " "
      wordSel.Collapse(Word.WdCollapseDirection.wdCollapseEnd)

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Ort)
      strName = objField.Name
      strResult = objField.Result
      objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
      objFormField.Name = strName
      objFormField.Result = strResult
      ' Four paragraph marks leave three empty lines between the town and the letter salutation.
      wordSel.TypeParagraph()
      wordSel.TypeParagraph()
      wordSel.TypeParagraph()
      wordSel.TypeParagraph()

      objField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Briefansprech)
      strName = objField.Name
      strResult = objField.Result
      objFormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
      objFormField.Name = strName
      objFormField.Result = strResult
      wordSel.TypeParagraph()

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Refreshes the address fields that AdresseEinfuegen put into the document with the chosen address.
  ''' </summary>
  Private Sub AdresseAktualisieren(pDataFieldsRep As DataFieldsRepository)

    ' Telefon1 and Telefax are in the list even when they were not inserted; fields that are not
    ' in the document are simply not found, so nothing is added.
    DatenfelderAktualisieren(pDataFieldsRep, DataFieldsRepository.EnumDataField.Adressanrede, DataFieldsRepository.EnumDataField.Name1,
                             DataFieldsRepository.EnumDataField.Telefon1, DataFieldsRepository.EnumDataField.Name2,
                             DataFieldsRepository.EnumDataField.Ansprech, DataFieldsRepository.EnumDataField.StraßeOderPostfach,
                             DataFieldsRepository.EnumDataField.Telefax, DataFieldsRepository.EnumDataField.NKZ,
                             DataFieldsRepository.EnumDataField.PLZ, DataFieldsRepository.EnumDataField.Ort,
                             DataFieldsRepository.EnumDataField.Briefansprech)

  End Sub

  ''' <summary>
  ''' Refreshes the user fields in the document with the newly logged-in user.
  ''' </summary>
  Private Sub BenutzerAktualisieren(pDataFieldsRep As DataFieldsRepository)

    ' The same update path as for the address, applied to the user fields that FirmenAuswahl has
    ' just reloaded.
    DatenfelderAktualisieren(pDataFieldsRep, DataFieldsRepository.EnumDataField.BenutzerName, DataFieldsRepository.EnumDataField.BenutzerTel,
                             DataFieldsRepository.EnumDataField.BenutzerFax, DataFieldsRepository.EnumDataField.BenutzerHandy,
                             DataFieldsRepository.EnumDataField.BenutzereMail, DataFieldsRepository.EnumDataField.BenutzerHomepage,
                             DataFieldsRepository.EnumDataField.BenutzerAbteilung1, DataFieldsRepository.EnumDataField.BenutzerAbteilung2,
                             DataFieldsRepository.EnumDataField.BenutzerAbteilung3, DataFieldsRepository.EnumDataField.BenutzerKurzzeichen)

  End Sub

  ''' <summary>
  ''' Every form field of the document named as one of the given fields gets that field's result, with
  ''' the phone and fax prefixes that AdresseEinfuegen writes.
  ''' </summary>
  Private Sub DatenfelderAktualisieren(pDataFieldsRep As DataFieldsRepository, ParamArray penuDataFields() As DataFieldsRepository.EnumDataField)

    ' For each given field, the result is cleaned and prefixed once and then written into every
    ' form field of that name. For example, after two address inserts both Name1 fields change.
    Try

      For Each enuDataField As DataFieldsRepository.EnumDataField In penuDataFields
        Dim objField As DataField = pDataFieldsRep(enuDataField)
        ' A Nothing result becomes an empty string, and line feeds are removed. For example, "A"
        ' CrLf "B" becomes "A" Cr "B".
        Dim strResult As String = If(objField.Result, "").Replace(vbLf, "")
        ' The prefixes are added only to non-empty values, so an emptied phone number leaves no
        ' bare "Tel.: " behind.
        If strResult <> "" And enuDataField = DataFieldsRepository.EnumDataField.Telefon1 Then strResult = "Tel.: " & strResult
        If strResult <> "" And enuDataField = DataFieldsRepository.EnumDataField.Telefax Then strResult = "Fax.: " & strResult
        For Each objFormField As Word.FormField In AppSettings.WordApp.ActiveDocument.FormFields
          If objFormField.Name = objField.Name Then objFormField.Result = strResult
        Next
      Next

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' The fax option is hidden for staff addresses, because AdresseEinfuegen writes no fax for them.
  ''' Both values are copied back whatever way the dialog closes.
  ''' </summary>
  Private Sub AdressEinfuegeOptionenAbfragen(pbolIstMitarbeiterAdresse As Boolean)

    Try

      Dim objWnd As New Windows.AdressEinfuegeOptionen()
      Dim objViewModel As New Classes.ViewModels.AdressEinfuegeOptionenViewModel()
      objViewModel.InsertPhoneDataField = AppSettings.InsertPhoneDataField
      objViewModel.InsertPhoneDataFieldVisible = True
      objViewModel.InsertFaxDataField = AppSettings.InsertFaxDataField
      objViewModel.InsertFaxDataFieldVisible = Not pbolIstMitarbeiterAdresse
      objWnd.DataContext = objViewModel

      objWnd.ShowDialog()

      AppSettings.InsertPhoneDataField = objViewModel.InsertPhoneDataField
      AppSettings.InsertFaxDataField = objViewModel.InsertFaxDataField

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Puts the picture on a new paragraph after the selection, embedded in the document rather than
  ''' linked. When notes are wanted and present, a "Notizen" form field followed by a paragraph mark
  ''' is added.
  ''' </summary>
  Private Sub BildEinfuegen(pstrImgFilePath As String, pstrImgNotes As String)

    Try

      Dim wordSel As Word.Selection = AppSettings.WordApp.Selection

      ' Collapsed to the end, so the picture goes in after any selected text.
      wordSel.Collapse(Word.WdCollapseDirection.wdCollapseEnd)

      wordSel.TypeParagraph()

      ' The second argument false means the picture is not linked to the file, and the third,
      ' true, means it is saved with the document. Later moving or deleting the file does not
      ' affect the document.
      wordSel.InlineShapes.AddPicture(pstrImgFilePath, False, True, wordSel.Range)

      If AppSettings.InsertImageNotes And Not String.IsNullOrEmpty(pstrImgNotes) Then

        wordSel.Range.Collapse(Word.WdCollapseDirection.wdCollapseStart)
        wordSel.TypeParagraph()
        wordSel.TypeParagraph()

        Dim objField As New DataField() With {
          .DataFieldType = DataField.EnumDataFieldType.FormField,
          .Delimiter = DataField.EnumDelimiter.Linebreak,
          .Name = "Notizen",
          .Result = pstrImgNotes
        }

        DatenfeldEinfuegen(objField)

      End If

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Opens the field selection window without blocking, so the method returns at once and the
  ''' insertion happens later, through the message handler. Unregistering before registering keeps
  ''' one handler per recipient; otherwise every reopening of the window would insert each chosen
  ''' field one more time.
  ''' </summary>
  Private Sub DatenfelderEinfuegen(pDataFieldsRep As DataFieldsRepository, penuDataFieldType As DataField.EnumDataFieldType)

    Try

      Dim objWnd As New Windows.DatenFeldAuswahl()
      Dim objViewModel As New Classes.ViewModels.DatenFeldAuswahlViewModel(pDataFieldsRep, penuDataFieldType, AppSettings.InsertLinebreaks)

      ' Each new view model gets its own handler, so line break changes in any open window reach
      ' AppSettings.
      AddHandler objViewModel.PropertyChanged, AddressOf Evt_DataFieldsSelectionViewModel_PropertyChanged

      Messenger.Default.Unregister(Of Classes.Messages.DataFieldsSelectedMessage)(Me, AddressOf Msg_DataFieldsSelectionViewModel_DataFieldsSelectedMessage)
      Messenger.Default.Register(Of Classes.Messages.DataFieldsSelectedMessage)(Me, AddressOf Msg_DataFieldsSelectionViewModel_DataFieldsSelectedMessage, False)

      objWnd.DataContext = objViewModel

      objWnd.Show()

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Inserts one field at the selection, then the delimiter, then moves the cursor past both. A
  ''' mail merge field uses only the name. A form field is named and filled with the result minus
  ''' line feeds, so a Nothing result throws and is reported here. A field without a type throws and
  ''' is reported the same way.
  ''' </summary>
  Private Sub DatenfeldEinfuegen(pDataField As DataField)

    Try

      Dim wordDoc As Word.Document = AppSettings.WordApp.ActiveDocument
      Dim wordSel As Word.Selection = AppSettings.WordApp.Selection

      Select Case pDataField.DataFieldType
        Case DataField.EnumDataFieldType.MailMergeField
          wordDoc.MailMerge.Fields.Add(wordSel.Range, pDataField.Name)
        Case DataField.EnumDataFieldType.FormField
          Dim objFormField As Word.FormField = wordDoc.FormFields.Add(wordSel.Range, Word.WdFieldType.wdFieldFormTextInput)
          objFormField.Name = pDataField.Name
          objFormField.Result = pDataField.Result.Replace(vbLf, "")
        Case Else
          Throw New ArgumentException("Beim Datenfeld " & pDataField.Name & " wurde der Datenfeldtyp nicht angegeben!")
      End Select

      ' A space delimiter replaces the selection with " ", and a line break delimiter adds a
      ' paragraph mark. Any other delimiter adds nothing, so the next field follows directly.
      Select Case pDataField.Delimiter
        Case DataField.EnumDelimiter.Space
          wordSel.Text = " "
        Case DataField.EnumDelimiter.Linebreak
          wordSel.TypeParagraph()
        Case Else
      End Select

      wordSel.Collapse(Word.WdCollapseDirection.wdCollapseEnd)

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Builds the list of users and their permitted firms, shows the login dialog, and applies the
  ''' chosen firm and user. It then refreshes the user fields in the document and drops the cached
  ''' document management object. The result is True only when all of this ran; a load error, a
  ''' cancelled dialog or an exception give False and leave the firm and user unchanged.
  ''' </summary>
  Private Function FirmenAuswahl() As Boolean

    ' The literal 0 converts to False.
    Dim bolResult As Boolean = 0

    Try

      Dim strErrMsg As String = ""
      Dim rep As New VelvelorFirmaRepository(AppSettings.DataAccess)

      Dim objFirmaList As List(Of Data.Entities.VelvelorFirma) = rep.GetList(strErrMsg)
      If Not String.IsNullOrEmpty(strErrMsg) Then
        MessageBox.Show("Fehler beim Laden der Firmen aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Function
      End If

      Dim repPW As New VelvelorPasswdRepository(AppSettings.DataAccess)
      Dim objPwdList As List(Of Data.Entities.VelvelorPasswd) = repPW.GetList(strErrMsg)
      If Not String.IsNullOrEmpty(strErrMsg) Then
        MessageBox.Show("Fehler beim Laden der Benutzerkonten aus der Datenbank" & vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Exit Function
      End If
      ' The supervisor entry is added to the list in code, so it can be chosen even though it does
      ' not come from the database.
      Dim objSupervisor As Data.Entities.VelvelorPasswd = Data.Entities.VelvelorPasswd.CreateSupervisor()
      objPwdList.Add(objSupervisor)

      Dim objPID_FirmaList As New List(Of DataClasses.cdPID_Firma)

      ' User number 999 is given every firm with PID 999, without a permission lookup. Every other
      ' user gets the permissions stored for them. A lookup error for any one user cancels the
      ' whole dialog.
      For Each intBenutzerNr As Integer In objPwdList.Select(Function(b) b.Nummer).ToList()

        If intBenutzerNr = 999 Then

          For Each objFirma As Data.Entities.VelvelorFirma In objFirmaList
            objPID_FirmaList.Add(New DataClasses.cdPID_Firma() With {.RecordNr = objFirma.RecordNr, .Firmenname = objFirma.Firmenname, .PID = 999})
          Next

        Else

          Dim objFirmenList As List(Of DataClasses.cdPID_Firma) = DataClasses.cdPID_Firma.GetFirmenListe(AppSettings.DataAccess, intBenutzerNr, strErrMsg)
          If Not String.IsNullOrEmpty(strErrMsg) Then
            MessageBox.Show(String.Format("Fehler beim Laden der Firmen-Zugriffsberechtigungen aus der Datenbank (Benutzer-Nr: {0})", intBenutzerNr) + vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
          End If

          objPID_FirmaList.AddRange(objFirmenList)

        End If

      Next

      ' The current firm's RecordNr is passed so the dialog can start on it.
      Dim objViewModel As New Classes.ViewModels.PasswortEingabeViewModel(objFirmaList, objPwdList, objPID_FirmaList, AppSettings.WDFirma.RecordNr)
      Dim objWnd As New Windows.PasswortEingabe()
      objWnd.DataContext = objViewModel

      If objWnd.ShowDialog() <> True Then Exit Function

      ' The firm is set before the user. The user data loaded just after reflects the new choice,
      ' and the user fields already in the document are rewritten with it.
      AppSettings.SetFirmenNr(objViewModel.Firma.RecordNr)
      AppSettings.SetBenutzerNr(objViewModel.Benutzer.Nummer)

      Dim objDataFieldsRep As New DataFieldsRepository()
      objDataFieldsRep.InsertWDUserData(AppSettings.WDBenutzer.AsDictionary(BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public))
      BenutzerAktualisieren(objDataFieldsRep)

      ' The next DokuMan access initialises again with the new user's name and number.
      _DokuMan = Nothing


      bolResult = True

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    Return bolResult

  End Function

  ''' <summary>
  ''' Decides whether the login dialog is needed. With no user or no firm set, it is shown. User 999
  ''' is accepted as is. Any other user is accepted only when their permissions include the current
  ''' firm. For example, user 5 with firms {1, 3} and current firm 2 gets the dialog. The result is
  ''' True when the current login stands or the dialog succeeded.
  ''' </summary>
  Private Function FirmenAnmeldung() As Boolean

    Dim bolResult As Boolean = 0

    Try

      Dim bolFirmenAuswahl As Boolean = False

      If AppSettings.WDBenutzer.Nummer <= 0 Or AppSettings.WDFirma.RecordNr <= 0 Then

        bolFirmenAuswahl = True

      ElseIf AppSettings.WDBenutzer.Nummer <> 999 Then

        'Aktuelle Benutzer- UND Firmennummer testen
        Dim strErrMsg As String = Nothing
        Dim objFirmenList As List(Of DataClasses.cdPID_Firma) = DataClasses.cdPID_Firma.GetFirmenListe(AppSettings.DataAccess, AppSettings.WDBenutzer.Nummer, strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then
          MessageBox.Show(String.Format("Fehler beim Laden der Firmen-Zugriffsberechtigungen aus der Datenbank (Benutzer-Nr: {0})", AppSettings.WDBenutzer.Nummer) + vbNewLine & vbNewLine & strErrMsg, "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
          ' A permission lookup error ends with False and shows no dialog, so the calling action
          ' stops.
          Exit Function
        End If
        bolFirmenAuswahl = Not objFirmenList.Any(Function(bf) bf.RecordNr = AppSettings.WDFirma.RecordNr)

      End If

      If bolFirmenAuswahl Then

        bolResult = FirmenAuswahl()

      Else

        bolResult = True

      End If

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try


    Return bolResult

  End Function

  ''' <summary>
  ''' Loads everything the add-in needs, in a fixed order: clear the old settings, store the Word
  ''' and add-in objects, upgrade the user settings, reset the temp folder, find the server path,
  ''' then read calsavex.ini for the document path and the database connection. It returns True only
  ''' when every step ran. On False, OnConnection skips the license check.
  ''' </summary>
  Private Function GetAppSettings(pWordApp As Object, pAddInInstance As Object) As Boolean

    Dim bolResult As Boolean = False

    Try

      AppSettings.Clear()

      AppSettings.WordApp = CType(pWordApp, Word.Application)
      AppSettings.AddInInstance = CType(pAddInInstance, COMAddIn)

      UpgradeMySettings()

      AppSettings.AddInDateiPfad = Assembly.GetExecutingAssembly().Location
      ' The temp folder is deleted with its content and created again on each connection, so the
      ' archive copies of earlier sessions do not pile up.
      AppSettings.AddInTempPfad = Path.GetTempPath().TrimEnd("\") & "\PelbeRel"
      If Directory.Exists(AppSettings.AddInTempPfad) Then FileHelper.DeleteDirectory(AppSettings.AddInTempPfad, True)
      If Not Directory.Exists(AppSettings.AddInTempPfad) Then Directory.CreateDirectory(AppSettings.AddInTempPfad)

      Dim strVelvelorPfadServer As String = AppSettings.VelvelorPfadServer
      ' The server path is looked for in this order: stored setting, then the 32-bit HKLM registry
      ' value, then a folder dialog. A path counts as valid only if calsavex.ini is in it.
      If String.IsNullOrEmpty(strVelvelorPfadServer) OrElse Not File.Exists(Path.Combine(strVelvelorPfadServer, "calsavex.ini")) Then

        strVelvelorPfadServer = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
        If String.IsNullOrEmpty(strVelvelorPfadServer) OrElse Not File.Exists(Path.Combine(strVelvelorPfadServer, "calsavex.ini")) Then

          strVelvelorPfadServer = PathHelper.OpenFolderBrowser(CType(Nothing, IWin32Window), "C:\Codex\Programme", False, "Velvelor wurde nicht gefunden." & vbNewLine & "Bitte wählen Sie den Velvelor-Ordner aus.")
          ' Cancelling the folder dialog ends the load with False and shows no message.
          If String.IsNullOrEmpty(strVelvelorPfadServer) Then Exit Function
          If Not File.Exists(Path.Combine(strVelvelorPfadServer, "calsavex.ini")) Then
            MessageBox.Show("Fehler: Ungültiger Velvelor-Pfad." & vbNewLine & "Die folgende Datei wurde nicht gefunden:" & vbNewLine & Path.Combine(strVelvelorPfadServer, "calsavex.ini"), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Function
          End If

        End If

        ' Stored without a trailing backslash, so the later "& \Daten" and "& \Dokumente" give a
        ' single separator. The setting is only rewritten when the stored path was not valid.
        AppSettings.VelvelorPfadServer = strVelvelorPfadServer.TrimEnd("\")

      End If

      ' An SQLDokuPath entry in the ini file sets the document root; otherwise the root is the
      ' Dokumente subfolder of the server path.
      Dim strSQLDokuPath As String = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
      AppSettings.VelveLorDokuPfad = If(Not String.IsNullOrEmpty(strSQLDokuPath), strSQLDokuPath.TrimEnd("\"), AppSettings.VelvelorPfadServer & "\Dokumente")

      AppSettings.DataAccess = New DataAccess()
      With AppSettings.DataAccess
        ' All connection values come from the same ini file. The database path is only used for
        ' JET, and the server, user and password only for SQL.
        .DatabasePath = Path.Combine(AppSettings.VelvelorPfadServer, "Daten")
        .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
        .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
        .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini"))
        ' An empty SQLServer entry in calsavex.ini means the Access (JET) database in the Daten folder
        ' is used.
        .DBType = If(String.IsNullOrEmpty(.Server), DataAccess.EnumDBType.JET, DataAccess.EnumDBType.SQL)
      End With

      bolResult = True

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    Return bolResult

  End Function

  ''' <summary>
  ''' Uses the standard user-settings upgrade pattern. While UpgradeNewRelease is true, Upgrade
  ''' copies the user settings kept from the previous build of the assembly. The flag is then set to
  ''' false and saved straight away, so the copy happens only once per build.
  ''' </summary>
  Private Sub UpgradeMySettings()

    Try

      Dim cfg As My.MySettings = My.Settings
      If cfg.UpgradeNewRelease = True Then
        cfg.Upgrade()        'Einstellungen werden übernommen
        cfg.UpgradeNewRelease = False     'UpgradeNewRelease sofort auf False setzen
        cfg.Save()           'Einstellungen abspeichern
      End If
      cfg = Nothing

    Catch ex As Exception
      MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "PelbeRel - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

  End Sub

  ''' <summary>
  ''' Replaces every tab stop of the current paragraph with one right-aligned stop at the text
  ''' width. Tab positions count from the left margin, so page width minus both margins lands on the
  ''' right margin. For example, a 595 pt page with 70 pt and 55 pt margins gives a stop at 470 pt.
  ''' </summary>
  Private Sub TabRechterRandSetzen()

    Dim wordDoc As Word.Document = AppSettings.WordApp.ActiveDocument
    Dim wordSel As Word.Selection = AppSettings.WordApp.Selection

    If wordSel.ParagraphFormat.TabStops.Count > 0 Then wordSel.ParagraphFormat.TabStops.ClearAll()

    Dim sngSeitenbreite As Single
    With wordDoc.PageSetup
      sngSeitenbreite = .PageWidth - (.RightMargin + .LeftMargin)
    End With

    wordSel.ParagraphFormat.TabStops.Add(sngSeitenbreite, Word.WdTabAlignment.wdAlignTabRight)

  End Sub

  ''' <summary>
  ''' Writes the fax once, flush right after a tab on the current address line. The caller's flag is
  ''' passed by reference and cleared here, so later calls during the same insert do nothing. An
  ''' empty fax still adds an empty named field, so that a later update can fill it.
  ''' </summary>
  Private Sub TelefaxPrüfenUndInAdresseSchreiben(pDataFieldsRep As DataFieldsRepository, ByRef prefbolTelefaxChkValue As Boolean)

    Dim wordSel As Word.Selection = AppSettings.WordApp.Selection

    If prefbolTelefaxChkValue Then

      TabRechterRandSetzen()

      wordSel.TypeText("" & vbTab)
      Dim objField As DataField = pDataFieldsRep(DataFieldsRepository.EnumDataField.Telefax)
      ' The type is set here because DatenfeldEinfuegen throws for a field whose type is not set,
      ' and the fax must become a form field. The "Fax.: " prefix matches the one
      ' DatenfelderAktualisieren writes.
      objField.DataFieldType = DataField.EnumDataFieldType.FormField
      If Not String.IsNullOrEmpty(objField.Result) Then
        objField.Result = "Fax.: " & objField.Result
      End If
      DatenfeldEinfuegen(objField)

      prefbolTelefaxChkValue = False

    End If

  End Sub

#End Region

End Class
