' Converts a settings object into separately stored named values and back, using the settings
' repository EinstRepo and the PropertiesFilter that come from the base class. Update turns each
' property into text and writes it with EinstellungSpeichern. Get loads each name with
' EinstellungLaden and turns the text back into the property type. Both methods walk the fixed
' settings in the same order and then the names in FensterEinstellungen, which are read and
' written through CallByName. An empty PropertiesFilter selects every setting. Errors come back
' through the ByRef message, and both methods stop at the first non-empty message, while
' exceptions become text through ErrorHelper.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
''' <summary>
''' Repository für die Einstellungen XWINARCHIVDMSGlobal
''' </summary>
Public Class XWinArchivDMSGlobalEinstellungenRepository
    Inherits EinstellungenRepositoryBase(Of XWinArchivDMSGlobalEinstellungen)


#Region "Properties"
    ''' <summary>
    ''' Set only by the constructor and never reassigned, so every use of DA on one instance reaches
    ''' the same DataAccess object.
    ''' </summary>
    Private _DA As Classes.DataAccess
    ''' <summary>
    ''' Overrides the base accessor so the base class works with the DataAccess handed to this
    ''' instance's constructor.
    ''' </summary>
    Protected Overrides ReadOnly Property DA As Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Fixed text overriding the base property; every instance returns the same name, whatever
    ''' DataAccess it was built with.
    ''' </summary>
    Public Overrides ReadOnly Property DBName As String
        Get
            Return "XWinArchivDMSGlobal"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <param name="pDA">Datenbank-Transaktion</param>
    Public Sub New(pDA As Classes.DataAccess)
        ' The argument is stored without a check, so a Nothing passed here is what DA later
        ' returns.
        _DA = pDA
    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Ändert die Einstellungen
    ''' </summary>
    ''' <param name="pEntity">zu änderndes Objekt</param>
    ''' <param name="pintBenuzterNr">Gibt an, welcher Benutzer die Einstellung besitzt</param>
    ''' <param name="prefstrErrMsg">Out-Parameter für Fehlermeldung</param>
    Public Overrides Sub Update(ByVal pEntity As XWinArchivDMSGlobalEinstellungen, ByVal pintBenuzterNr As Integer, ByRef prefstrErrMsg As String)
        ' Cleared first because every block below treats a non-empty message as failure; a message
        ' left over from the caller would otherwise stop the method after its first write.
        prefstrErrMsg = ""
        ' Settings are written one at a time in a fixed order, and the order is shared with Get; a
        ' failure ends the method, and values written before it stay written because nothing here
        ' undoes them.
        Try
            ' With an empty PropertiesFilter every setting is written, otherwise only the names it
            ' contains; with a filter holding only "PdfRendering", just that block runs and every
            ' other stored value is left as it was.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokuInDBSpeichern") Then
                ' Boolean.ToString gives "True" or "False", which Boolean.TryParse in Get accepts,
                ' so a saved flag loads back unchanged; the third argument is empty here.
                EinstRepo.EinstellungSpeichern("DokuInDBSpeichern", pEntity.DokuInDBSpeichern.ToString(), String.Empty, prefstrErrMsg)
                ' Checked right after its own write, so a failure in this setting keeps every
                ' later setting, including the window settings, from being written.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BilderInDBSpeichern") Then
                ' Same Boolean round trip as the block above, and again stored with an empty third
                ' argument.
                EinstRepo.EinstellungSpeichern("BilderInDBSpeichern", pEntity.BilderInDBSpeichern.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeraeteAnzeigen") Then
                ' This setting and five others (VorlagenAnzeigen, KategorieBearbeitungAnzeigen,
                ' DokumenteLoeschenErlauben, OrdnerBearbeitungErlauben, DokumentenAnsichten) pass
                ' the user number as text, so 42 becomes "42". Every other setting passes an empty
                ' string, so changing which blocks pass it changes what EinstellungSpeichern
                ' receives for them.
                EinstRepo.EinstellungSpeichern("GeraeteAnzeigen", pEntity.GeraeteAnzeigen.ToString(), pintBenuzterNr.ToString(), prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VorlagenAnzeigen") Then
                EinstRepo.EinstellungSpeichern("VorlagenAnzeigen", pEntity.VorlagenAnzeigen.ToString(), pintBenuzterNr.ToString(), prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KategorieBearbeitungAnzeigen") Then
                EinstRepo.EinstellungSpeichern("KategorieBearbeitungAnzeigen", pEntity.KategorieBearbeitungAnzeigen.ToString(), pintBenuzterNr.ToString(), prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumenteLoeschenErlauben") Then
                EinstRepo.EinstellungSpeichern("DokumenteLoeschenErlauben", pEntity.DokumenteLoeschenErlauben.ToString(), pintBenuzterNr.ToString(), prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumentHinzufuegeAktion") Then
                ' Text settings are passed without conversion, and Get assigns the stored text
                ' straight back, so whatever string the property holds is what is saved.
                EinstRepo.EinstellungSpeichern("DokumentHinzufuegeAktion", pEntity.DokumentHinzufuegeAktion, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MerklistenSchliessAktion") Then
                ' Stored as plain text like DokumentHinzufuegeAktion; this class does not compare
                ' the value against any list of allowed actions.
                EinstRepo.EinstellungSpeichern("MerklistenSchliessAktion", pEntity.MerklistenSchliessAktion, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PdfRendering") Then
                ' Stored and read back as text, like HtmlRendering further down; this class checks
                ' no value here.
                EinstRepo.EinstellungSpeichern("PdfRendering", pEntity.PdfRendering, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OrdnerBearbeitungErlauben") Then
                ' Another setting that passes the user number; the flag goes through the same
                ' ToString and TryParse round trip as the others.
                EinstRepo.EinstellungSpeichern("OrdnerBearbeitungErlauben", pEntity.OrdnerBearbeitungErlauben.ToString(), pintBenuzterNr.ToString(), prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OCRTextErkennung") Then
                ' The two OCR flags are separate settings written by separate calls, so a failure
                ' on this one leaves OCRToolAutoStart unwritten.
                EinstRepo.EinstellungSpeichern("OCRTextErkennung", pEntity.OCRTextErkennung.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OCRToolAutoStart") Then
                EinstRepo.EinstellungSpeichern("OCRToolAutoStart", pEntity.OCRToolAutoStart.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HtmlRendering") Then
                ' A text setting with an empty third argument, read back in Get by plain
                ' assignment.
                EinstRepo.EinstellungSpeichern("HtmlRendering", pEntity.HtmlRendering, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MailsAlsPDFAnzeigen") Then
                ' A Boolean setting with an empty third argument, parsed back with TryParse in
                ' Get.
                EinstRepo.EinstellungSpeichern("MailsAlsPDFAnzeigen", pEntity.MailsAlsPDFAnzeigen.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CodexPdfAnzeige") Then
                ' CodexPdfAnzeige and CodexBildAnzeige are independent flags, each with its own
                ' write and its own error check.
                EinstRepo.EinstellungSpeichern("CodexPdfAnzeige", pEntity.CodexPdfAnzeige.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CodexBildAnzeige") Then
                EinstRepo.EinstellungSpeichern("CodexBildAnzeige", pEntity.CodexBildAnzeige.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumentenAnsichten") Then
                ' Flattens the pairs into one string, so A→"1" and B→"2" become "A=1;B=2", and an
                ' empty collection becomes an empty string. Get splits at ";" and then at the
                ' first "=", so a key must contain neither character and a value must not contain
                ' ";" if the pair is to load back as written. A Nothing collection makes Select
                ' throw, and the Catch turns that into the message.
                Dim dokumentenAnsichtenString As String = String.Join(";", pEntity.DokumentenAnsichten.Select(Function(kvp) kvp.Key & "=" & kvp.Value))
                ' Stored with the user number, while DefaultDokumentenAnsicht below is stored with
                ' an empty third argument.
                EinstRepo.EinstellungSpeichern("DokumentenAnsichten", dokumentenAnsichtenString, pintBenuzterNr.ToString(), prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DefaultDokumentenAnsicht") Then
                ' Saved as text without checking that it matches a key of DokumentenAnsichten.
                EinstRepo.EinstellungSpeichern("DefaultDokumentenAnsicht", pEntity.DefaultDokumentenAnsicht, String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumentenAnsichtZuKategorienSpeichern") Then
                ' Boolean flag stored with an empty third argument; Get parses it back with
                ' TryParse.
                EinstRepo.EinstellungSpeichern("DokumentenAnsichtZuKategorienSpeichern", pEntity.DokumentenAnsichtZuKategorienSpeichern.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CodexAppProAlleMitarbeiterAuswaehlen") Then
                ' Last of the fixed settings; only the window settings in the loop below are
                ' written after it.
                EinstRepo.EinstellungSpeichern("CodexAppProAlleMitarbeiterAuswaehlen", pEntity.CodexAppProAlleMitarbeiterAuswaehlen.ToString(), String.Empty, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
            End If

            ' the settings of the WinArchivDMSSettings window, stored for all users under their property names
            For Each strName In FensterEinstellungen
                ' The names come from FensterEinstellungen and are tested against the same filter,
                ' so a caller can select a window setting by its property name.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(strName) Then
                    ' CallByName reads the entity property whose name matches the setting at run
                    ' time, and CStr makes it text. A name in FensterEinstellungen without a
                    ' matching readable property throws and ends in the Catch, so the array and
                    ' the entity's properties have to stay in step.
                    EinstRepo.EinstellungSpeichern(strName, CStr(CallByName(pEntity, strName, CallType.Get)), String.Empty, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Sub
                End If
            Next

        Catch ex As Exception
            ' Replaces any message with text from ErrorHelper; writes that finished before the
            ' exception are not reverted here.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Liest einen Datenbankeintrag und liefert ihn als Objekt <see cref="XWinArchivDMSGlobalEinstellungen"/> zurück
    ''' </summary>
    ''' <param name="prefstrErrMsg">Out-Parameter für Fehlermeldung</param>
    Private Shared ReadOnly FensterEinstellungen As String() = {"Default_DB_Name", "Default_Mandant", "Tesseract_Dir", "Default_Ansichten_global", "Default_Einstellungen_Ansichten_global", "Default_Verknuepfte_Formulare_global"}

    ''' <summary>
    ''' Builds the settings object for a user number from the stored values. The result is Nothing
    ''' with an empty message when no requested setting exists, and Nothing with a message when a
    ''' load fails or throws.
    ''' </summary>
    Public Overrides Function [Get](ByVal pintBenuzterNr As Integer,
                                    ByRef prefstrErrMsg As String) As XWinArchivDMSGlobalEinstellungen
        ' Cleared so that the check after each load sees only messages from this call, and not a
        ' stale value from the caller.
        prefstrErrMsg = ""

        Try
            ' Starts as Nothing, and the same variable goes to every EinstellungLaden call below;
            ' this method never reads it itself.
            Dim drGruppenEinstellungen As List(Of Entities.Einstellung) = Nothing
            ' Created only when the first stored setting is found, so if no requested setting
            ' exists the method returns Nothing with an empty message, and callers have to tell
            ' that apart from a failure by looking at the message.
            Dim l As XWinArchivDMSGlobalEinstellungen = Nothing

            ' Same filter rule as in Update; properties outside the filter keep the values a new
            ' object starts with.
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokuInDBSpeichern") Then
                ' Every load passes the user number as an Integer, whereas Update passes it as
                ' text for only six settings and an empty string for the rest.
                Dim dokuInDBEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "DokuInDBSpeichern", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    ' Any load error discards everything read so far, so a caller never gets a
                    ' partly filled object together with a message.
                    Return Nothing
                End If
                ' A missing record is not an error: the property keeps its default and nothing is
                ' added to OriginalEinstellungen.
                If Not IsNothing(dokuInDBEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    ' Every record found is kept, even one whose text does not parse, so
                    ' OriginalEinstellungen reflects what was stored, not what was applied.
                    l.OriginalEinstellungen.Add(dokuInDBEinstellung)
                    Dim boolWert As Boolean = False
                    ' TryParse ignores case and surrounding whitespace, so "True", "true" and "
                    ' FALSE " all parse; text such as "1" or "ja" fails silently and the property
                    ' keeps its default.
                    If Boolean.TryParse(dokuInDBEinstellung.Wert, boolWert) Then
                        l.DokuInDBSpeichern = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BilderInDBSpeichern") Then
                Dim bilderInDBEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "BilderInDBSpeichern", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(bilderInDBEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(bilderInDBEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(bilderInDBEinstellung.Wert, boolWert) Then
                        ' A failed parse here does not stop loading; the remaining settings are
                        ' still read.
                        l.BilderInDBSpeichern = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeraeteAnzeigen") Then
                Dim geraeteAnzeigenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "GeraeteAnzeigen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(geraeteAnzeigenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(geraeteAnzeigenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(geraeteAnzeigenEinstellung.Wert, boolWert) Then
                        ' Loaded with the user number even though Update writes this one with the
                        ' number as text; the two calls must agree on how the record is found.
                        l.GeraeteAnzeigen = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VorlagenAnzeigen") Then
                Dim vorlagenAnzeigenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "VorlagenAnzeigen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(vorlagenAnzeigenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(vorlagenAnzeigenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(vorlagenAnzeigenEinstellung.Wert, boolWert) Then
                        l.VorlagenAnzeigen = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KategorieBearbeitungAnzeigen") Then
                Dim kategorieBearbeitungAnzeigenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "KategorieBearbeitungAnzeigen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(kategorieBearbeitungAnzeigenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(kategorieBearbeitungAnzeigenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(kategorieBearbeitungAnzeigenEinstellung.Wert, boolWert) Then
                        l.KategorieBearbeitungAnzeigen = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumenteLoeschenErlauben") Then
                Dim dokumenteLoeschenErlaubenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "DokumenteLoeschenErlauben", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(dokumenteLoeschenErlaubenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(dokumenteLoeschenErlaubenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(dokumenteLoeschenErlaubenEinstellung.Wert, boolWert) Then
                        ' Same Boolean handling as above: a record that does not parse still
                        ' counts as found, so it still creates the result object.
                        l.DokumenteLoeschenErlauben = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumentHinzufuegeAktion") Then
                Dim dokumentHinzufuegeAktionEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "DokumentHinzufuegeAktion", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(dokumentHinzufuegeAktionEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(dokumentHinzufuegeAktionEinstellung)
                    ' Text settings are copied straight from Wert, so an empty stored string
                    ' replaces the default with an empty string.
                    l.DokumentHinzufuegeAktion = dokumentHinzufuegeAktionEinstellung.Wert
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MerklistenSchliessAktion") Then
                Dim merklistenschliessAktionEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "MerklistenSchliessAktion", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(merklistenschliessAktionEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(merklistenschliessAktionEinstellung)
                    ' No conversion or check; the stored text becomes the property value as it is.
                    l.MerklistenSchliessAktion = merklistenschliessAktionEinstellung.Wert
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PdfRendering") Then
                Dim pdfRenderingEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "PdfRendering", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(pdfRenderingEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(pdfRenderingEinstellung)
                    ' Read back as text, matching the unconverted write in Update.
                    l.PdfRendering = pdfRenderingEinstellung.Wert
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OrdnerBearbeitungErlauben") Then
                Dim ordnerBearbeitungErlaubenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "OrdnerBearbeitungErlauben", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(ordnerBearbeitungErlaubenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(ordnerBearbeitungErlaubenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(ordnerBearbeitungErlaubenEinstellung.Wert, boolWert) Then
                        ' Parsed the same way as the other flags; a stored "False" sets the
                        ' property to False rather than leaving it at its default.
                        l.OrdnerBearbeitungErlauben = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OCRTextErkennung") Then
                Dim ocrTextErkennungEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "OCRTextErkennung", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(ocrTextErkennungEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(ocrTextErkennungEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(ocrTextErkennungEinstellung.Wert, boolWert) Then
                        ' OCRTextErkennung and OCRToolAutoStart are parsed independently, so one
                        ' may load while the other keeps its default.
                        l.OCRTextErkennung = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("OCRToolAutoStart") Then
                Dim ocrToolAutoStartEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "OCRToolAutoStart", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(ocrToolAutoStartEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(ocrToolAutoStartEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(ocrToolAutoStartEinstellung.Wert, boolWert) Then
                        l.OCRToolAutoStart = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("HtmlRendering") Then
                Dim htmlRenderingEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "HtmlRendering", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(htmlRenderingEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(htmlRenderingEinstellung)
                    ' Copied as text, like PdfRendering.
                    l.HtmlRendering = htmlRenderingEinstellung.Wert
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("MailsAlsPDFAnzeigen") Then
                Dim mailsAlsPDFAnzeigenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "MailsAlsPDFAnzeigen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(mailsAlsPDFAnzeigenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(mailsAlsPDFAnzeigenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(mailsAlsPDFAnzeigenEinstellung.Wert, boolWert) Then
                        ' A flag that fails to parse keeps the new object's default without
                        ' raising an error.
                        l.MailsAlsPDFAnzeigen = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CodexPdfAnzeige") Then
                Dim codexPdfAnzeigenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "CodexPdfAnzeige", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(codexPdfAnzeigenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(codexPdfAnzeigenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(codexPdfAnzeigenEinstellung.Wert, boolWert) Then
                        ' CodexPdfAnzeige and CodexBildAnzeige are loaded and parsed separately,
                        ' each with its own error check.
                        l.CodexPdfAnzeige = boolWert
                    End If
                End If
            End If

            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CodexBildAnzeige") Then
                Dim codexBildAnzeigenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "CodexBildAnzeige", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(codexBildAnzeigenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(codexBildAnzeigenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(codexBildAnzeigenEinstellung.Wert, boolWert) Then
                        l.CodexBildAnzeige = boolWert
                    End If
                End If
            End If

            'Ansichten
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumentenAnsichten") Then
                Dim dokumentenAnsichtenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "DokumentenAnsichten", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                ' The record is added to OriginalEinstellungen before its text is parsed, so it is
                ' kept even when no pair can be read from it.
                If Not IsNothing(dokumentenAnsichtenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(dokumentenAnsichtenEinstellung)
                    ' Each ";" segment is split at its first "=", so "A=1;B=x=y" gives A→"1" and
                    ' B→"x=y". A segment without "=", such as the empty one after a trailing ";",
                    ' is skipped, so the remaining settings still load. An empty value is skipped
                    ' entirely and leaves the collection as the new object has it.
                    If Not String.IsNullOrEmpty(dokumentenAnsichtenEinstellung.Wert) Then
                        'Key Value Paare händisch lesen
                        dokumentenAnsichtenEinstellung.Wert.Split(";"c).Where(Function(s) s.Contains("=")).ToList().ForEach(
                            Sub(s) l.DokumentenAnsichten.Add(s.Substring(0, s.IndexOf("=")), s.Substring(s.IndexOf("=") + 1)))
                    End If
                End If
            End If
            'DefaultDokumentenAnsicht
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DefaultDokumentenAnsicht") Then
                Dim defaultDokumentenAnsichtEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "DefaultDokumentenAnsicht", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(defaultDokumentenAnsichtEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(defaultDokumentenAnsichtEinstellung)
                    ' Copied as text; nothing here checks that it names a key that was loaded into
                    ' DokumentenAnsichten.
                    l.DefaultDokumentenAnsicht = defaultDokumentenAnsichtEinstellung.Wert
                End If
            End If
            'Ansichten zu Kategorien speichern
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumentenAnsichtZuKategorienSpeichern") Then
                Dim dokumentenAnsichtZuKategorienSpeichernEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "DokumentenAnsichtZuKategorienSpeichern", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(dokumentenAnsichtZuKategorienSpeichernEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(dokumentenAnsichtZuKategorienSpeichernEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(dokumentenAnsichtZuKategorienSpeichernEinstellung.Wert, boolWert) Then
                        ' Same TryParse rule: only text that parses as "True" or "False" changes
                        ' the property.
                        l.DokumentenAnsichtZuKategorienSpeichern = boolWert
                    End If
                End If
            End If

            'CodexAppProAlleMitarbeiterAuswaehlen
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("CodexAppProAlleMitarbeiterAuswaehlen") Then
                Dim codexAppProAlleMitarbeiterAuswaehlenEinstellung As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, "CodexAppProAlleMitarbeiterAuswaehlen", pintBenuzterNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return Nothing
                End If
                If Not IsNothing(codexAppProAlleMitarbeiterAuswaehlenEinstellung) Then
                    If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                    l.OriginalEinstellungen.Add(codexAppProAlleMitarbeiterAuswaehlenEinstellung)
                    Dim boolWert As Boolean = False
                    If Boolean.TryParse(codexAppProAlleMitarbeiterAuswaehlenEinstellung.Wert, boolWert) Then
                        ' Last of the fixed settings; the window settings below are read after it.
                        l.CodexAppProAlleMitarbeiterAuswaehlen = boolWert
                    End If
                End If
            End If

            ' Window settings load last, in array order, after all fixed settings have been
            ' applied.
            For Each strName In FensterEinstellungen
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(strName) Then
                    Dim einst As Entities.Einstellung = EinstRepo.EinstellungLaden(drGruppenEinstellungen, strName, pintBenuzterNr, prefstrErrMsg)
                    ' Same rule as the fixed settings: a load error returns Nothing and drops
                    ' everything read so far.
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
                    If Not IsNothing(einst) Then
                        If IsNothing(l) Then l = New XWinArchivDMSGlobalEinstellungen
                        l.OriginalEinstellungen.Add(einst)
                        ' CallByName assigns the stored text to the property of the same name. If
                        ' that property is not a String, the text is converted on assignment, and
                        ' text that cannot be converted throws, so the Catch returns Nothing for
                        ' the whole call.
                        CallByName(l, strName, CallType.Set, einst.Wert)
                    End If
                End If
            Next

            ' May still be Nothing here with an empty message, when the filter excluded every
            ' setting or none of the requested records existed.
            Return l

        Catch ex As Exception
            ' Exceptions from any of the steps above become text here, and the partly filled
            ' object is dropped.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

#End Region


End Class
End Namespace
