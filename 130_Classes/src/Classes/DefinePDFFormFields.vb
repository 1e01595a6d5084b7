' Builds lists of PDF form-field values and dropdown options for filling print templates from
' project, repair, address, contact, site, user and info-database records loaded through the
' repositories. The public entry points for work orders, visit reports and info-database prints
' load the main record and pass it to private builders. Each builder fills its own PdfFileContent
' and returns its FormFields, and the caller joins these lists in order. Field names are made from
' an optional print prefix, a category such as "Kunden" or "Auftraggeber" and a suffix, and the
' shared helper writes every value under several name variants. Load errors are shown in a message
' box and turn into an empty list, except in the info-database path, whose own lookups throw.
Imports System.Windows
Imports Classes.DataClasses
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports PdfLib
Imports Adresse = Common.VB.Data.Entities.Adresse
Imports PrjVormaske = Common.VB.Data.Entities.PrjVormaske
Imports PrjVormaskeRepository = Common.VB.Data.Repositories.PrjVormaskeRepository

Namespace Classes
    ''' <summary>
    ''' The class holds no state: every method is Shared and each builder collects into its own
    ''' local PdfFileContent, so calls are independent. Results are plain lists. Where this class
    ''' reads a value back by name it uses FirstOrDefault, which returns the first matching entry.
    ''' </summary>
    Public Class DefinePDFFormFields
        ''' <summary>
        ''' Writes one value under several field names so a template can use any of the naming
        ''' variants. With pintIndex 0, a call for "Kunden_Ort" adds "Kunden_Ort",
        ''' "Hide_Kunden_Ort", "Kunden_Ort_TD" and "Hide_Kunden_Ort_TD". With pintIndex 3, a call
        ''' for "Material_Menge" adds "Material_Menge3" and "Material_Menge(3)" instead, which is
        ''' how table rows are numbered from 1. Any index of zero or less takes the unnumbered
        ''' branch.
        ''' </summary>
        Private Shared Sub AddFormFieldValue(pPdfFileContent As PdfFileContent, pstrName As String, pstrValue As String, Optional pintIndex As Integer = 0)
            If pintIndex > 0 Then
                pPdfFileContent.AddFormFieldValue(pstrName & pintIndex.ToString, pstrValue)
                pPdfFileContent.AddFormFieldValue(pstrName & "(" & pintIndex.ToString & ")", pstrValue)
            Else
                pPdfFileContent.AddFormFieldValue(pstrName, pstrValue)
                pPdfFileContent.AddFormFieldValue("Hide_" & pstrName, pstrValue)
                pPdfFileContent.AddFormFieldValue(pstrName & "_TD", pstrValue)
                pPdfFileContent.AddFormFieldValue("Hide_" & pstrName & "_TD", pstrValue)
            End If
        End Sub

        ''' <summary>
        ''' Builds the fields for one address under the category pstrAdressKategorie; for example,
        ''' prefix "" and category "Kunden" give names like "Kunden_Name1" and "Kunden_PLZ". The
        ''' FIBU record feeds only the "_DatevNr" field. The combined address-plus-phone block is
        ''' written last under pstrAdresseMitTelFeldName, which gets the prefix but not the
        ''' category. If the FIBU lookup reports an error, the whole address block is dropped and an
        ''' empty list is returned after the message box.
        ''' </summary>
        Private Shared Function DefinePDFFormFieldsAdresse(pDA As DataAccess, pAdr As Adresse, pstrAdressKategorie As String, pstrAdresseMitTelFeldName As String, pbolAdressAnschriftMitAnrede As Boolean, pintAdressAnschriftMaxAnzNamensZeilen As Integer, Optional pstrPrefix As String = "") As List(Of FormFieldContent)
            ' Suffix of the field that carries the customer number, so category "Kunden" yields
            ' "Kunden_Nr".
            Const cFIBUGegenkonto As String = "_Nr"
            Dim File As New PdfFileContent

            Dim fibu As FIBU = Nothing
            ' FIBU is only looked up for a known address group, because the repository is created
            ' per group. For Unbekannt, the new FIBU created below supplies the Gegenkonto.
            If pAdr.Adressgruppe <> EnumAdressgruppe.Unbekannt Then
                ' Aus der Stammadresse werden diese Informationen nicht geladen, sondern werden bei IBEIS geprüft.
                ' In der Anwendung werden diese nicht geschrieben. Daher bei IBEIS nachschauen.
                Dim fibuRepository As New FIBURepository(pDA, pAdr.Adressgruppe)
                Dim strErrMsg As String = ""
                ' The lookup key is the address's customer number. Failure is signalled through
                ' the error-text argument rather than by an exception, so the text is checked
                ' next.
                fibu = fibuRepository.GetByKundenNr(pAdr.KundenNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim title As String = "Fehler beim Laden der FIBU-Daten AdrNr: " & pAdr.KundenNr
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If
            End If
            ' Replaces a missing FIBU record (unknown group, or no row for the customer number)
            ' with a new instance, so fibu.Gegenkonto.ToString below never dereferences Nothing.
            If fibu Is Nothing Then fibu = New FIBU

            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & cFIBUGegenkonto, pAdr.KundenNr)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Anrede", pAdr.AdressAnrede)
            ' "_Name1" holds the name reordered by VornameVorNachname, while "_Name1_NichtGedreht"
            ' keeps the stored "Name, Vorname" form.
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Name1", VornameVorNachname(pAdr.Name1))
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Name1_NichtGedreht", pAdr.Name1)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Name2", pAdr.Name2)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Name3", pAdr.Name3)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Name4", pAdr.Name4)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Straße", pAdr.Straße)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_NKZ", pAdr.NKZ)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_PLZ", pAdr.PLZ1)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Ort", pAdr.Ort)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Telefon1", pAdr.Telefon1)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Telefon2", pAdr.Telefon2)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Fax", pAdr.Telefax)
            ' "_Adresse" is the formatted postal block from GetAnschrift, shaped by the caller's
            ' Anrede flag and name-line limit. It is also the starting text of the combined block
            ' built below.
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Adresse", pAdr.GetAnschrift(pbolAdressAnschriftMitAnrede, pintAdressAnschriftMaxAnzNamensZeilen))
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_SAPKundenNr", pAdr.SAPKundenNr)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_Mail", pAdr.eMail)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_DatevNr", fibu.Gegenkonto.ToString)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_UStID", pAdr.UStID)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_MobilTel1", pAdr.Mobil1)
            AddFormFieldValue(File, pstrPrefix & pstrAdressKategorie & "_MobilTel2", pAdr.Mobil2)

            ' The combined block is built from values already written above, read back by exact
            ' name from File.FormFields, so these names must match the ones used in the
            ' AddFormFieldValue calls. strTelefon1 starts out as the address text.
            Dim strTelefon1 As String = File.FormFields.FirstOrDefault(Function(ff) String.Equals(ff.Name, pstrPrefix & pstrAdressKategorie & "_Adresse")).Value
            Dim strTel As String = File.FormFields.FirstOrDefault(Function(ff) String.Equals(ff.Name, pstrPrefix & pstrAdressKategorie & "_Telefon1")).Value
            ' Each non-empty phone number adds one labelled line, with a line break only when text
            ' already exists. For example, address "Street 1" with Telefon1 "123" and an empty
            ' MobilTel1 gives "Street 1", a newline, then "Tel.: 123". An empty address with only
            ' a mobile number "456" gives just "Mobil: 456". Telefon2 and fax are not part of this
            ' block.
            If Not String.IsNullOrEmpty(strTel) Then
                If Not String.IsNullOrEmpty(strTelefon1) Then strTelefon1 &= vbNewLine
                strTelefon1 &= "Tel.: " & strTel
            End If
            Dim strMobil As String = File.FormFields.FirstOrDefault(Function(ff) String.Equals(ff.Name, pstrPrefix & pstrAdressKategorie & "_MobilTel1")).Value
            If Not String.IsNullOrEmpty(strMobil) Then
                If Not String.IsNullOrEmpty(strTelefon1) Then strTelefon1 &= vbNewLine
                strTelefon1 &= "Mobil: " & strMobil
            End If
            ' Written under the prefix plus the caller's field name, e.g.
            ' "Kunden_AdresseMitTelefon" from the info-database path or "Auftraggeber" from the
            ' work-order path.
            AddFormFieldValue(File, pstrPrefix & pstrAdresseMitTelFeldName, strTelefon1)

            Return File.FormFields
        End Function

        ''' <summary>
        ''' Maps a contact person to "Ansprechpartner_*" fields; the category is fixed and only
        ''' pstrPrefix varies. The caller passes a new Ansprechpartner when none was found, so this
        ''' method has no lookup or error path.
        ''' </summary>
        Private Shared Function DefinePDFFormFieldsAnsprech(pAnsprech As Ansprechpartner, Optional pstrPrefix As String = "") As List(Of FormFieldContent)
            Dim File As New PdfFileContent

            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_SAPNr", pAnsprech.SAPAnsprechNr)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Anrede", pAnsprech.Anrede)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Titel", pAnsprech.Titel)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Abteilung", pAnsprech.Abteilung)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Name", VornameVorNachname(pAnsprech.Name))
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Name_NichtGedreht", pAnsprech.Name)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Name2", pAnsprech.Name2)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Name3", pAnsprech.Name3)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Name4", pAnsprech.Name4)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Straße", pAnsprech.Straße)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_PLZ", pAnsprech.PLZ)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Ort", pAnsprech.Ort)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Telefon", pAnsprech.Telefon)
            ' The template's mobile-phone field is filled from the Autotelefon property.
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Mobiltelefon", pAnsprech.Autotelefon)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Telefax", pAnsprech.Telefax)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Erreichbar", pAnsprech.Erreichbar)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_Notizen", pAnsprech.Notizen)
            AddFormFieldValue(File, pstrPrefix & "Ansprechpartner_eMail", pAnsprech.eMail)

            Return File.FormFields
        End Function

        ''' <summary>
        ''' Public entry for the work-order form. It loads the project or repair header by number
        ''' and all employees for the staff dropdowns. It then combines the header fields, under
        ''' category "Auftraggeber", with the work-order fields and the material and time tables.
        ''' Load errors in this method, and any exception, are shown to the user and yield an empty
        ''' list instead of propagating.
        ''' </summary>
        Public Shared Function DefinePDFFormFieldsArbeitsAuftrag(pDA As DataAccess, pstrPrjRepNr As String, pbolIstReparatur As Boolean) As List(Of FormFieldContent)
            Try
                Dim prjVormaske As IVormaske = Nothing
                Dim strErrMsg As String = ""
                ' pbolIstReparatur chooses between the repair and project repositories. Both
                ' return IVormaske, so the rest of the method works the same on either.
                If pbolIstReparatur Then
                    Dim repVormaskeRepository As New RepVormaskeRepository(pDA)
                    prjVormaske = repVormaskeRepository.GetByRepNr(pstrPrjRepNr, strErrMsg)
                Else
                    Dim prjVormaskeRepository As New PrjVormaskeRepository(pDA)
                    prjVormaske = prjVormaskeRepository.GetByPrjNr(pstrPrjRepNr, strErrMsg)
                End If
                ' The error check comes before the Nothing check, so a failed load is reported to
                ' the user.
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim title As String = "Fehler beim Laden der Projekt-Daten PrjRepNr: " & If(pbolIstReparatur, "R", "P") & pstrPrjRepNr
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If

                ' A load that succeeds but finds no record returns an empty list without any
                ' message.
                If IsNothing(prjVormaske) Then Return New List(Of FormFieldContent)

                ' alle Mitarbeiter laden:
                Dim ma_Repository As New MitarbStammdatenRepository(pDA)
                ' The employee list is loaded once here and later feeds the option list of the
                ' Zeitaufwand_Mitarbeiter dropdowns.
                Dim mitarbeiters = ma_Repository.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim title As String = "Fehler beim Laden der Mitarbeiter-Daten."
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If

                Dim formFields As New List(Of FormFieldContent)
                ' The header fields must be added first, because the Bauvorhaben lookups below
                ' read them back from this list. "Auftraggeber" serves both as the address
                ' category and as the name of the combined address-with-phone field, with the
                ' Anrede included.
                formFields.AddRange(DefinePDFFormFieldsPrjRepVor(pDA, prjVormaske, "Auftraggeber", "Auftraggeber", "Auftraggeber", True, 0))

                Dim File As New PdfFileContent
                AddFormFieldValue(File, "Reparatur", If(pbolIstReparatur, "Ja", "Nein"))
                ' Null-conditional access yields Nothing when the field is absent, which
                ' String.IsNullOrEmpty then treats as empty. The names carry no prefix because the
                ' call above passed none.
                Dim strBauvorhaben As String = formFields.FirstOrDefault(Function(ff) String.Equals(ff.Name, "Bauvorhaben_Adresse"))?.Value
                Dim strBauvorhabenTel As String = formFields.FirstOrDefault(Function(ff) String.Equals(ff.Name, "Bauvorhaben_Telefon"))?.Value
                ' Same joining rule as in the address block: a "Tel.: " line is appended only for
                ' a non-empty phone, with a line break only if an address exists.
                If Not String.IsNullOrEmpty(strBauvorhabenTel) Then
                    If Not String.IsNullOrEmpty(strBauvorhaben) Then strBauvorhaben &= vbNewLine
                    strBauvorhaben &= "Tel.: " & strBauvorhabenTel
                End If
                AddFormFieldValue(File, "Bauvorhaben", strBauvorhaben)
                AddFormFieldValue(File, "Bemerkung", prjVormaske.Bemerkung)
                ' The same text is written under an ASCII spelling and an umlaut spelling of the
                ' field name, so either template variant is filled.
                AddFormFieldValue(File, "AuszufuehrendeArbeiten", prjVormaske.AuszuführendeArbeiten)
                AddFormFieldValue(File, "auszuführende Arbeiten", prjVormaske.AuszuführendeArbeiten)
                ' An unset print date leaves the field empty; otherwise it is printed as
                ' dd.MM.yyyy.
                AddFormFieldValue(File, "DruckDatum", If(prjVormaske.ArbAufDruckDatum Is Nothing, String.Empty, prjVormaske.ArbAufDruckDatum.Value.ToString("dd.MM.yyyy")))
                ' Booleans print as "Ja" or "Nein", the same convention as "Reparatur" above.
                AddFormFieldValue(File, "Fahrtpauschale", If(prjVormaske.Fahrtpauschale, "Ja", "Nein"))

                ' Tabelle Material: alten Code in Einzelfelder umwandeln
                ' Array aufteilen für jede Spalte in mehrere Liste
                ' Mehrere For-Schleiffen zum Ausfüllen der Spalten
                Dim arrMaterial() As String = prjVormaske.Material.Replace("»", "Þ").Replace("¿", "Þ").TrimEnd("Þ"c).Split("Þ"c)
                ' The Material text is a flat sequence of cells, four per row. The replacements
                ' fold both » and ¿ into Þ so one Split yields that sequence, and index Mod 4
                ' picks each column. For example, "a»b»c»d¿e»f»g»h¿" becomes "aÞbÞcÞdÞeÞfÞgÞh"
                ' after TrimEnd, giving ArtikelNr [a, e], Bez [b, f], Mengeneinheit [c, g] and
                ' Menge [d, h].
                Dim lstMaterialArtikelNr As List(Of String) = arrMaterial.Where(Function(str, index) index Mod 4 = 0).ToList()
                Dim lstMaterialBez As List(Of String) = arrMaterial.Where(Function(str, index) index Mod 4 = 1).ToList()
                Dim lstMaterialMengeneinheit As List(Of String) = arrMaterial.Where(Function(str, index) index Mod 4 = 2).ToList()
                ' TrimEnd removes every trailing Þ, so empty cells at the very end vanish and the
                ' last columns may be shorter. An empty Material still splits into one empty
                ' string, giving an empty "Material_ArtikelNr1".
                Dim lstMaterialMenge As List(Of String) = arrMaterial.Where(Function(str, index) index Mod 4 = 3).ToList()

                ' Each column is written in its own loop with 1-based row numbers. For example,
                ' the second article number goes to "Material_ArtikelNr2",
                ' "Material_ArtikelNr(2)", "Material_Nummer_AL2" and "Material_Nummer_AL(2)".
                ' Separate loops cope with columns of different lengths.
                For i As Integer = 0 To lstMaterialArtikelNr.Count - 1
                    AddFormFieldValue(File, "Material_ArtikelNr", lstMaterialArtikelNr(i), i + 1)
                    AddFormFieldValue(File, "Material_Nummer_AL", lstMaterialArtikelNr(i), i + 1)
                Next
                For i As Integer = 0 To lstMaterialBez.Count - 1
                    AddFormFieldValue(File, "Material_Bezeichnung", lstMaterialBez(i), i + 1)
                Next

                For i As Integer = 0 To lstMaterialMengeneinheit.Count - 1
                    AddFormFieldValue(File, "Material_Mengeneinheit", lstMaterialMengeneinheit(i), i + 1)
                Next
                For i As Integer = 0 To lstMaterialMenge.Count - 1
                    AddFormFieldValue(File, "Material_Menge", lstMaterialMenge(i), i + 1)
                Next

                ' Tabelle Zeitliche Aufwand: alten Code in Einzelfelder umwandeln
                ' Array aufteilen für jede Spalte in mehrere Liste
                ' Mehrere For-Schleiffen zum Ausfüllen der Spalten
                Dim arrZeitaufwandMitarbeiter() As String = prjVormaske.Zeit.TrimEnd("Þ"c).Split("Þ"c)
                ' The Zeit text alternates employee and date cells, so even indexes are employees
                ' and odd indexes are dates. "m1Þd1Þm2Þd2Þ" gives employees [m1, m2] and dates
                ' [d1, d2]. An odd cell count leaves the last employee without a date.
                Dim lstZeitaufwandMitarbeiter As List(Of String) = arrZeitaufwandMitarbeiter.Where(Function(str, index) index Mod 2 = 0).ToList()
                Dim lstZeitaufwandDatum As List(Of String) = arrZeitaufwandMitarbeiter.Where(Function(str, index) index Mod 2 = 1).ToList()

                For i As Integer = 0 To lstZeitaufwandMitarbeiter.Count - 1
                    Dim strZeitaufwandMitarbeiter As String = lstZeitaufwandMitarbeiter(i)
                    ' First writes the stored employee name as plain text into each numbered row
                    ' field.
                    AddFormFieldValue(File, "Zeitaufwand_Mitarbeiter", strZeitaufwandMitarbeiter, i + 1)
                Next

                ' Names are sorted by Name1, so each option number is a position in this sorted
                ' list. The FindIndex lookup below uses the same list.
                Dim lstMitarbeiterNames As List(Of String) = (From m In mitarbeiters
                                                              Order By m.Name1
                                                              Select m.Name1).ToList()
                ' For each index i below the employee count, field "Zeitaufwand_Mitarbeiter<i+1>"
                ' receives the full option list, each name with export value j+1. With names [A,
                ' B, C], rows 1 to 3 each get the options A→"1", B→"2" and C→"3". The number of
                ' rows given options follows the number of employees.
                For i As Integer = 0 To lstMitarbeiterNames.Count - 1
                    For j As Integer = 0 To lstMitarbeiterNames.Count - 1
                        File.AddFormFieldOption("Zeitaufwand_Mitarbeiter" & (i + 1).ToString, lstMitarbeiterNames(j), (j + 1).ToString)
                    Next
                Next
                For i As Integer = 0 To lstZeitaufwandMitarbeiter.Count - 1
                    Dim strZeitaufwandMitarbeiter As String = lstZeitaufwandMitarbeiter(i)
                    ' Maps each stored name to its option number by a case-insensitive match in
                    ' the sorted list; stored "b" against [A, B, C] gives index 1 and value "2".
                    ' Names not found get no option number and keep only the text written above.
                    Dim indexNames As Integer = lstMitarbeiterNames.FindIndex(Function(str) String.Equals(str, strZeitaufwandMitarbeiter, StringComparison.InvariantCultureIgnoreCase))
                    If indexNames >= 0 Then
                        ' Called on File directly rather than through the helper, so only the
                        ' "Zeitaufwand_Mitarbeiter<n>" form receives the option number, not the
                        ' "(n)" form.
                        File.AddFormFieldValue("Zeitaufwand_Mitarbeiter" & (i + 1).ToString, (indexNames + 1).ToString)
                    End If
                Next

                For i As Integer = 0 To lstZeitaufwandDatum.Count - 1
                    Dim strZeitaufwandDatum As String = lstZeitaufwandDatum(i)
                    ' Dates are written in their stored text form, without the parsing and
                    ' dd.MM.yyyy formatting applied to other dates here.
                    AddFormFieldValue(File, "Zeitaufwand_Datum", strZeitaufwandDatum, i + 1)
                Next

                ' The work-order fields follow the header fields in the returned list.
                formFields.AddRange(File.FormFields)

                Return formFields
            Catch ex As Exception
                ' Any exception is reported through CdMsgBox.ShowErr and turned into an empty
                ' list. This includes a NullReferenceException from a Nothing Material or Zeit
                ' text.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                Return New List(Of FormFieldContent)
            End Try
        End Function

        ''' <summary>
        ''' Maps a construction site to "Baustellen_*" fields. Callers pass a new Baustelle when
        ''' none was found, so there is no lookup or error path here. "_NKZ" is filled from the Land
        ''' property, and "_Nr" from the numeric BaustellenNr as text.
        ''' </summary>
        Private Shared Function DefinePDFFormFieldsBaustelle(pBau As Baustelle, Optional pstrPrefix As String = "") As List(Of FormFieldContent)
            Dim File As New PdfFileContent

            AddFormFieldValue(File, pstrPrefix & "Baustellen_Bauleiter", pBau.Bauleiter)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Nr", pBau.BaustellenNr.ToString)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Bemerkungen", pBau.Bemerkungen)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_KundenNr", pBau.KundenNr)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_NKZ", pBau.Land)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Name", pBau.Name)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Ort", pBau.Ort)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_PLZ", pBau.PLZ)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Straße", pBau.Straße)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Suchwort", pBau.Suchwort)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Telefax", pBau.Telefax)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Telefon", pBau.Telefon1)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Telefon2", pBau.Telefon2)
            AddFormFieldValue(File, pstrPrefix & "Baustellen_Adresse", pBau.Anschrift)

            Return File.FormFields
        End Function

        ''' <summary>
        ''' Builds the fields for one user; category "Sachbearbeiter", for example, gives
        ''' "Sachbearbeiter_Name" and "Sachbearbeiter_Telefon". The user record is looked up by
        ''' pstrBenutzerName, which callers pass already reordered by VornameVorNachname. The
        ''' unreordered form is only written to "_Name_NichtGedreht".
        ''' </summary>
        Private Shared Function DefinePDFFormFieldsBenutzer(pDA As DataAccess, pstrBenutzerName As String, pstrBenutzerNameNichtGedreht As String, pstrBenutzerKategorie As String, Optional pstrPrefix As String = "") As List(Of FormFieldContent)
            Dim wipaRepository As New VelvelorPasswdRepository(pDA)
            Dim strErrMsg As String = ""
            Dim wipa As VelvelorPasswd = wipaRepository.GetByName(pstrBenutzerName, strErrMsg)
            ' A load error drops the whole user block. A user that is simply not found still
            ' yields the two name fields, and the IsNothing checks below set every contact and
            ' department field to an empty string.
            If Not String.IsNullOrEmpty(strErrMsg) Then
                Dim title As String = "Fehler beim Laden der Benutzer-Daten Benutzer: " & pstrBenutzerName
                CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return New List(Of FormFieldContent)
            End If

            Dim File As New PdfFileContent
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Name", pstrBenutzerName)
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Name_NichtGedreht", pstrBenutzerNameNichtGedreht)
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Telefon", If(Not IsNothing(wipa), wipa.Tel, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Fax", If(Not IsNothing(wipa), wipa.Fax, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Handy", If(Not IsNothing(wipa), wipa.Handy, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Mail", If(Not IsNothing(wipa), wipa.eMail, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Homepage", If(Not IsNothing(wipa), wipa.Homepage, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Kurzzeichen", If(Not IsNothing(wipa), wipa.Kurzzeichen, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Abteilung1", If(Not IsNothing(wipa), wipa.Abteilung1, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Abteilung2", If(Not IsNothing(wipa), wipa.Abteilung2, String.Empty))
            AddFormFieldValue(File, pstrPrefix & pstrBenutzerKategorie & "_Abteilung3", If(Not IsNothing(wipa), wipa.Abteilung3, String.Empty))

            ' The returned list is a separate List instance from File.FormFields.
            Dim formFields As New List(Of FormFieldContent)
            formFields.AddRange(File.FormFields)

            Return formFields
        End Function

        ''' <summary>
        ''' Public entry for info-database prints. It writes every stored info value of the area and
        ''' number under its configured field name, then adds the fields of the related project,
        ''' address or construction site. In pstrNr, the first character selects the group or kind
        ''' and the rest is the key. Its own load errors are thrown as exceptions with a truncated
        ''' message instead of being shown.
        ''' </summary>
        Public Shared Function DefinePDFFormFieldsInfoDB(pDA As DataAccess, penuBereich As EnumInfoDBBereich, pstrNr As String, Optional pstrDruckfeldPrefix As String = "") As List(Of FormFieldContent)
            Dim f As New PdfFileContent

            ' Infos einfügen
            ' --------------
            Dim infoDBEingabeWertRepository As New InfoDBEingabeWertRepository(pDA)
            Dim errmsg As String = ""
            ' A Nothing number is treated as empty. An empty number derives no key, so only the
            ' info values are returned.
            Dim Nr As String = If(pstrNr, "")
            ' The area is passed by its enum name.
            Dim infoDBWerts As List(Of InfoDBEingabeWert) = infoDBEingabeWertRepository.GetListByBereichNr(penuBereich.ToString, Nr, True, errmsg)
            ' Unlike the other builders, this one throws on errors; ErrorHelper.TruncateErrMsg
            ' shortens the message, and the caller must handle the exception.
            If Not String.IsNullOrEmpty(errmsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(errmsg))
            For Each infoDBWert As InfoDBEingabeWert In infoDBWerts
                Dim datenwert As String = infoDBWert.Wert

                ' Value conversion depends on the configured data type; any other type passes the
                ' stored text through unchanged.
                Select Case infoDBWert.Konfig.DatentypEnum
                    Case EnumInfoDBDatentyp.Auswahl
                        ' Line breaks in the configured choices are normalized to CR, so "a" CRLF
                        ' "b" LF "c" becomes the three options a, b and c, each with its own text
                        ' as export value.
                        Dim lst As List(Of String) = infoDBWert.Konfig.Auswahlfelder.Replace(vbNewLine, vbCr).Replace(vbLf, vbCr).Split(vbCr).ToList
                        For Each str As String In lst
                            f.AddFormFieldOption(infoDBWert.Konfig.Datenfeld, str, str)
                        Next

                    Case EnumInfoDBDatentyp.Datum
                        Dim d As DateTime
                        ' DateTime.TryParse uses the current culture. A value that does not parse,
                        ' including an empty one, becomes an empty field rather than an error.
                        If DateTime.TryParse(datenwert, d) Then
                            datenwert = d.ToString("dd.MM.yyyy")
                        Else
                            datenwert = String.Empty
                        End If

                    Case EnumInfoDBDatentyp.Checkbox
                        ' Only the exact text "1" counts as checked; empty, "0" or anything else
                        ' prints "Nein".
                        datenwert = If(datenwert = "1", "Ja", "Nein")

                End Select

                Dim Name As String = infoDBWert.Konfig.Datenfeld
                ' Info fields use the configured Datenfeld name directly, without
                ' pstrDruckfeldPrefix and without the Hide_ and _TD variants that
                ' AddFormFieldValue adds.
                f.AddFormFieldValue(Name, datenwert)
            Next
            Dim formFields As New List(Of FormFieldContent)
            formFields.AddRange(f.FormFields)

            ' Anderen Kategorien einfügen
            ' ---------------------------
            Dim adrGroup As EnumAdressgruppe = Adresse.GetAdressgruppe(Left(Nr, 1))
            Dim strKundenNr As String = ""
            Dim strPrjRepNr As String = ""
            Dim intBaustNr As Integer = 0
            Dim bolBAufIstReparatur As Boolean = False
            Select Case penuBereich
                Case EnumInfoDBBereich.KundenInteressenten, EnumInfoDBBereich.Lieferanten, EnumInfoDBBereich.Architekten, EnumInfoDBBereich.Sonstige
                    ' Address areas use the number after the first character as the customer
                    ' number, so "<c>123" gives "123".
                    strKundenNr = Mid(Nr, 2)

                Case EnumInfoDBBereich.KundenInteressentenBaustellen, EnumInfoDBBereich.ArchitektenBaustellen, EnumInfoDBBereich.SonstigeBaustellen
                    ' Site areas use "customer|site": "<c>123|7" gives customer "123" and site 7.
                    ' A missing or non-numeric site part leaves intBaustNr at 0, which skips the
                    ' site block.
                    Dim arr_Nr As String() = Nr.Split("|"c)
                    strKundenNr = Mid(arr_Nr(0), 2)
                    If arr_Nr.Count > 1 Then
                        Integer.TryParse(arr_Nr(1), intBaustNr)
                    End If

                Case EnumInfoDBBereich.Projekte
                    strPrjRepNr = Mid(Nr, 2)
                    ' For projects, a leading "R" marks a repair and any other character a
                    ' project. The rest of the number goes to the matching repository.
                    bolBAufIstReparatur = Left(Nr, 1) = "R"
            End Select
            Dim strPräfix As String = ""
            ' The prefix becomes the address category in field names, e.g. "Kunden_Name1" or
            ' "Interessenten_Name1". Sonstige, SonstigeBaustellen and any other area fall to
            ' "Adresse".
            Select Case penuBereich
                Case EnumInfoDBBereich.KundenInteressenten, EnumInfoDBBereich.KundenInteressentenBaustellen
                    strPräfix = If(adrGroup = EnumAdressgruppe.Interessent, "Interessenten", "Kunden")
                Case EnumInfoDBBereich.Lieferanten
                    strPräfix = "Lieferanten"
                Case EnumInfoDBBereich.Architekten, EnumInfoDBBereich.ArchitektenBaustellen
                    strPräfix = "Architekten"
                Case EnumInfoDBBereich.Projekte
                    ' Projects use the same choice between Kunden and Interessenten, based on the
                    ' group derived from the number's first character.
                    strPräfix = If(adrGroup = EnumAdressgruppe.Interessent, "Interessenten", "Kunden")
                Case Else
                    strPräfix = "Adresse"
            End Select
            ' Name of the combined address-with-phone field, e.g. "Kunden_AdresseMitTelefon".
            Dim strAdressMitTelFeldName As String = strPräfix & "_AdresseMitTelefon"

            ' Projekt
            If Not String.IsNullOrEmpty(strPrjRepNr) Then
                Dim strErrMsg As String = ""
                Dim prjVormaske As IVormaske = Nothing
                ' A missing project or repair record is replaced by a new instance that carries
                ' only the number. The project fields are then still written, mostly empty,
                ' instead of being skipped.
                If bolBAufIstReparatur Then
                    prjVormaske = New RepVormaskeRepository(pDA).GetByRepNr(strPrjRepNr, strErrMsg)
                    prjVormaske = If(prjVormaske, New RepVormaske With {.PrjRepNr = strPrjRepNr})
                Else
                    prjVormaske = New PrjVormaskeRepository(pDA).GetByPrjNr(strPrjRepNr, strErrMsg)
                    prjVormaske = If(prjVormaske, New PrjVormaske With {.PrjRepNr = strPrjRepNr})
                End If
                ' The error is checked after the new instance is created; either way, an error
                ' aborts the whole method with an exception.
                If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
                ' The address block is requested without Anrede and with at most two name lines.
                ' "Projekt" is the category of the project address fields, such as
                ' "Projekt_RechnungsAdresse".
                formFields.AddRange(DefinePDFFormFieldsPrjRepVor(pDA, prjVormaske, strPräfix, strAdressMitTelFeldName, "Projekt", False, 2, pstrDruckfeldPrefix))
            End If

            ' Adresse
            If Not String.IsNullOrEmpty(strKundenNr) And adrGroup <> EnumAdressgruppe.Unbekannt Then
                Dim strErrMsg As String = ""
                Dim adresse As Adresse = New AdresseRepository(pDA, adrGroup).GetByKundenNr(strKundenNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
                ' An unknown customer number still produces the address fields, from a new Adresse
                ' that carries only the group and number.
                adresse = If(adresse, New Adresse() With {.Adressgruppe = adrGroup, .KundenNr = strKundenNr})
                formFields.AddRange(DefinePDFFormFieldsAdresse(pDA, adresse, strPräfix, strAdressMitTelFeldName, False, 2, pstrDruckfeldPrefix))
            End If

            ' Baustelle
            If intBaustNr <> 0 And adrGroup <> EnumAdressgruppe.Unbekannt Then
                Dim strErrMsg As String = ""
                ' The site is looked up by both site number and customer number, with the same
                ' fallback to a new instance.
                Dim baust As Baustelle = New BaustelleRepository(pDA, adrGroup).GetByBaustellenNrKundenNr(intBaustNr, strKundenNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
                baust = If(baust, New Baustelle() With {.Adressgruppe = adrGroup, .KundenNr = strKundenNr})
                formFields.AddRange(DefinePDFFormFieldsBaustelle(baust, pstrDruckfeldPrefix))
            End If

            Return formFields
        End Function

        ''' <summary>
        ''' Builds the fields shared by all project and repair prints: header data, result sums and
        ''' reminder dates, then the customer address, project addresses, contact person and the two
        ''' responsible users, in that order. PrjStamm is non-Nothing only when the header is a
        ''' PrjVormaske, so every project-only field is written empty for repairs. An error in this
        ''' method's own lookups shows a message box and returns an empty list, discarding the whole
        ''' block.
        ''' </summary>
        Private Shared Function DefinePDFFormFieldsPrjRepVor(pDA As DataAccess, pPrjRep As IVormaske, pstrAdressKategorie As String, pstrAdresseMitTelFeldName As String, pstrProjektAdressKategorie As String, pbolAdressAnschriftMitAnrede As Boolean, pintAdressAnschriftMaxAnzNamensZeilen As Integer, Optional pstrPrefix As String = "") As List(Of FormFieldContent)
            Dim PrjStamm As PrjVormaske = TryCast(pPrjRep, PrjVormaske)
            Dim strErrMsg As String = ""

            ' Projektergebnis -----------------------------------------------
            Dim projektergebnis As Projektergebnis = Nothing
            ' Project results exist only for projects. Repairs and missing rows get a new
            ' Projektergebnis, whose values feed the two sums below.
            If Not pPrjRep.IstReparatur Then
                Dim projektergebnisRepository As New ProjektergebnisRepository(pDA)
                projektergebnis = projektergebnisRepository.GetByPrjNr(pPrjRep.PrjRepNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim title As String = "Fehler beim Laden der Projektergebnis-Daten PrjNr: " & pPrjRep.PrjRepNr
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If
            End If
            If projektergebnis Is Nothing Then projektergebnis = New Projektergebnis

            ' Erinnerungen ---------------------------------------------------
            Dim erinnerungRepository As New ErinnerungRepository(pDA)
            ' Reminders are looked up for both kinds, with IstReparatur passed along with the
            ' number.
            Dim erinnerung As Erinnerung = erinnerungRepository.GetByProjektNr(pPrjRep.PrjRepNr, pPrjRep.IstReparatur, strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                Dim title As String = "Fehler beim Laden der Erinnerungen PrjRepNr: " & If(pPrjRep.IstReparatur, "R", "P") & pPrjRep.PrjRepNr
                CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return New List(Of FormFieldContent)
            End If
            If erinnerung Is Nothing Then erinnerung = New Erinnerung

            ' Adresse ---------------------------------------------------------
            Dim adresse As Adresse = Nothing
            ' An address is only fetched for a known group, because the repository is created per
            ' group.
            If pPrjRep.Adressgruppe <> EnumAdressgruppe.Unbekannt Then
                ' Aus der Stammadresse werden diese Informationen nicht geladen, sondern werden bei IBEIS geprüft.
                ' In der Anwendung werden diese nicht geschrieben. Daher bei IBEIS nachschauen.
                Dim adressRepository As New AdresseRepository(pDA, pPrjRep.Adressgruppe)
                adresse = adressRepository.GetByKundenNr(pPrjRep.KundenNr, strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    ' The message shows the header's HNr, while the lookup used its KundenNr.
                    Dim title As String = "Fehler beim Laden der Adress-Daten AdrNr: " & pPrjRep.HNr
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If
            End If
            ' Wenn Adresse für Kunden/Interessent/.. nicht vorhanden ist, Dummy erstellen => Projekt-Daten direkt verwenden
            If IsNothing(adresse) Then
                ' Copies the header's H* fields into an Adresse so DefinePDFFormFieldsAdresse
                ' fills the same field names. NKZ and Telefon2 come only from a PrjVormaske, and
                ' no Adressgruppe is assigned here.
                adresse = New Adresse With {
                    .KundenNr = pPrjRep.KundenNr,
                    .AdressAnrede = pPrjRep.HAnrede,
                    .Name1 = pPrjRep.HName1,
                    .Name2 = pPrjRep.HName2,
                    .Name3 = pPrjRep.HName3,
                    .Name4 = pPrjRep.HName4,
                    .Straße = pPrjRep.HStraße,
                    .NKZ = If(IsNothing(PrjStamm), String.Empty, PrjStamm.HNKZ),
                    .PLZ1 = pPrjRep.HPLZ,
                    .Ort = pPrjRep.HOrt,
                    .Telefon1 = pPrjRep.HTelefon1,
                    .Telefon2 = If(IsNothing(PrjStamm), String.Empty, PrjStamm.HTelefon2),
                    .Telefax = pPrjRep.HFax}
            End If

            ' Ansprechpartner----------------------------------------------------
            Dim ansprech As Ansprechpartner = Nothing
            ' A contact person is only loaded for projects with a known group and a positive
            ' AnsprechpartnerNr. Repairs and all other cases get a new Ansprechpartner.
            If Not IsNothing(PrjStamm) Then
                If PrjStamm.Adressgruppe <> EnumAdressgruppe.Unbekannt Then
                    If PrjStamm.AnsprechpartnerNr > 0 Then
                        ' Aus der Stammadresse wird diese Informationen nicht geladen, sondern wird bei IBEIS geprüft.
                        ' In der Anwendung wird sie nicht geschrieben. Daher bei IBEIS nachschauen.
                        Dim ansprechRepository As New AnsprechpartnerRepository(pDA, PrjStamm.Adressgruppe)
                        ansprech = ansprechRepository.GetByRecordNr(PrjStamm.AnsprechpartnerNr, strErrMsg)
                        If Not String.IsNullOrEmpty(strErrMsg) Then
                            Dim title As String = "Fehler beim Laden der Ansprechpartner-Daten AnsprechpartnerNr: " & PrjStamm.AnsprechpartnerNr.ToString
                            CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                            Return New List(Of FormFieldContent)
                        End If
                    End If
                End If
            End If
            If ansprech Is Nothing Then ansprech = New Ansprechpartner

            ' Definitions erstellen ---------------------------------------------------------------------------
            Dim File As New PdfFileContent
            ' The block starts with the Bauvorhaben fields, which the work-order and visit-report
            ' builders read back by name.
            AddFormFieldValue(File, pstrPrefix & "Bauvorhaben_Nr", pPrjRep.BNr)

            AddFormFieldValue(File, pstrPrefix & "Bauvorhaben_Adresse", pPrjRep.BAdresseOhneTel)
            AddFormFieldValue(File, pstrPrefix & "Bauvorhaben_Telefon", pPrjRep.BTelefon)
            AddFormFieldValue(File, pstrPrefix & "Projekt_Nr", pPrjRep.PrjRepNr)
            AddFormFieldValue(File, pstrPrefix & "Projekt_Suchwort", pPrjRep.Suchbegriff)
            AddFormFieldValue(File, pstrPrefix & "Projekt_Bezeichnung", pPrjRep.Bezeichnung)
            AddFormFieldValue(File, pstrPrefix & "Projekt_Lieferdatum", pPrjRep.Lieferung)
            ' The offer validity date exists only on PrjVormaske, so repairs and unset dates print
            ' empty.
            AddFormFieldValue(File, pstrPrefix & "Projekt_AngebotGueltig", If(IsNothing(PrjStamm), String.Empty, If(PrjStamm.AngebotGueltigDatum.HasValue, PrjStamm.AngebotGueltigDatum.Value.ToString("dd.MM.yyyy"), String.Empty)))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Bestellzeichen", pPrjRep.Bestellzeichen)
            ' Dates in this block use the dd.MM.yyyy pattern and become empty when unset.
            AddFormFieldValue(File, pstrPrefix & "Projekt_ErfasstAm", If(pPrjRep.EDatum.HasValue, pPrjRep.EDatum.Value.ToString("dd.MM.yyyy"), String.Empty))
            AddFormFieldValue(File, pstrPrefix & "Projekt_MWSt", pPrjRep.MWSt.ToString)
            AddFormFieldValue(File, pstrPrefix & "Projekt_Kontierungsobjekt", If(IsNothing(PrjStamm), String.Empty, PrjStamm.Kontierungsobjekt))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Verfuegungsbetrag", If(IsNothing(PrjStamm), String.Empty, PrjStamm.Verfügungsbetrag.ToString("F2")))
            AddFormFieldValue(File, pstrPrefix & "Projekt_SAPNr", If(IsNothing(PrjStamm), String.Empty, PrjStamm.SAPAngebotsNr))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Gebäudebezeichnung", If(IsNothing(PrjStamm), String.Empty, PrjStamm.Gebäudebezeichnung))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Projektart", pPrjRep.Projektart)
            ' The offer sum is planned profit plus planned cost, and the invoice sum is the actual
            ' counterpart. For example, 1000 and 250.5 give 1250.5, printed with "F2" as two
            ' decimals in the current culture, which uses a comma separator under German settings.
            Dim Angebotssumme As Double = projektergebnis.Soll_GewinnGesamtKalkuliert + projektergebnis.Soll_KostenGesamtKalkuliert
            AddFormFieldValue(File, pstrPrefix & "Projekt_Angebotssumme", Angebotssumme.ToString("F2"))
            Dim Rechnungssumme As Double = projektergebnis.Ist_GewinnGesamtKalkuliert + projektergebnis.Ist_KostenGesamtKalkuliert
            AddFormFieldValue(File, pstrPrefix & "Projekt_Rechnungssumme", Rechnungssumme.ToString("F2"))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Status", pPrjRep.Status)
            AddFormFieldValue(File, pstrPrefix & "Projekt_MareonBarcode", If(Not IsNothing(PrjStamm), If(String.IsNullOrEmpty(PrjStamm.MareonJobERP), String.Empty, PrjStamm.Kontierungsobjekt), String.Empty))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Notiz_Angebot", If(IsNothing(PrjStamm), String.Empty, PrjStamm.DruckNotizAngebot))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Notiz_Auftragsbestätigung", If(IsNothing(PrjStamm), String.Empty, PrjStamm.DruckNotizAuftragsbest))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Notiz_Rechnung", If(IsNothing(PrjStamm), String.Empty, PrjStamm.DruckNotizRechnung))

            ' Reminder dates come from the loaded Erinnerung, or from a new one whose unset dates
            ' produce empty fields.
            AddFormFieldValue(File, pstrPrefix & "Projekt_Erinnerung_Wiedervorlage", If(erinnerung.Wiedervorlagedatum.HasValue, erinnerung.Wiedervorlagedatum.Value.ToString("dd.MM.yyyy"), String.Empty))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Erinnerung_Abgabedatum", If(erinnerung.Abgabedatum.HasValue, erinnerung.Abgabedatum.Value.ToString("dd.MM.yyyy"), String.Empty))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Erinnerung_Zuschlagsfrist", If(erinnerung.Zuschlagsfrist.HasValue, erinnerung.Zuschlagsfrist.Value.ToString("dd.MM.yyyy"), String.Empty))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Erinnerung_Auftragsende", If(erinnerung.Auftragsende.HasValue, erinnerung.Auftragsende.Value.ToString("dd.MM.yyyy"), String.Empty))
            AddFormFieldValue(File, pstrPrefix & "Projekt_Erinnerung_Auftragsbeginn", If(erinnerung.Auftragsbeginn.HasValue, erinnerung.Auftragsbeginn.Value.ToString("dd.MM.yyyy"), String.Empty))

            Dim formFields As New List(Of FormFieldContent)
            formFields.AddRange(File.FormFields)
            ' The order of the AddRange calls fixes the order of the returned list. Header fields
            ' come first, so FirstOrDefault lookups by name find them before any later entry.
            formFields.AddRange(DefinePDFFormFieldsAdresse(pDA, adresse, pstrAdressKategorie, pstrAdresseMitTelFeldName, pbolAdressAnschriftMitAnrede, pintAdressAnschriftMaxAnzNamensZeilen, pstrPrefix))
            formFields.AddRange(DefinePDFFormFieldsProjektAdressen(pPrjRep, pstrProjektAdressKategorie, pstrPrefix))
            formFields.AddRange(DefinePDFFormFieldsAnsprech(ansprech, pstrPrefix))
            ' Users are looked up under the reordered name, and the stored form goes to the
            ' "_NichtGedreht" field. Technischer_Leiter is printed under the category
            ' "Projektleiter".
            formFields.AddRange(DefinePDFFormFieldsBenutzer(pDA, VornameVorNachname(pPrjRep.Sachbearbeiter), pPrjRep.Sachbearbeiter, "Sachbearbeiter", pstrPrefix))
            formFields.AddRange(DefinePDFFormFieldsBenutzer(pDA, VornameVorNachname(pPrjRep.Technischer_Leiter), pPrjRep.Technischer_Leiter, "Projektleiter", pstrPrefix))

            Return formFields
        End Function

        ''' <summary>
        ''' Fills five project address fields under pstrProjektAdressKategorie. Offer and invoice
        ''' addresses come from the interface; the other three come only from a PrjVormaske. For a
        ''' repair a new PrjVormaske is used, so those three fields hold whatever a fresh instance
        ''' holds.
        ''' </summary>
        Private Shared Function DefinePDFFormFieldsProjektAdressen(pPrjRep As IVormaske, pstrProjektAdressKategorie As String, Optional pstrPrefix As String = "") As List(Of FormFieldContent)
            Dim File As New PdfFileContent

            Dim prjVor As PrjVormaske = TryCast(pPrjRep, PrjVormaske)
            If prjVor Is Nothing Then prjVor = New PrjVormaske

            AddFormFieldValue(File, pstrPrefix & pstrProjektAdressKategorie & "_AngebotAdresse", pPrjRep.AngebotAdresse)
            AddFormFieldValue(File, pstrPrefix & pstrProjektAdressKategorie & "_RechnungsAdresse", pPrjRep.RechnungsAdresse)
            AddFormFieldValue(File, pstrPrefix & pstrProjektAdressKategorie & "_AuftragsbestätigungsAdresse", prjVor.AufbestAdresse)
            AddFormFieldValue(File, pstrPrefix & pstrProjektAdressKategorie & "_ArchitektAdresse", prjVor.ArchitektAdresse)
            AddFormFieldValue(File, pstrPrefix & pstrProjektAdressKategorie & "_ArchitektTelefon", prjVor.ArchitektTelefon)

            Return File.FormFields
        End Function

        ''' <summary>
        ''' Public entry for the visit-report form. It loads the same header and employees as the
        ''' work order, then the report's notes, information and capture date, its staff list and
        ''' one appointment row. A missing project, repair or report returns an empty list without a
        ''' message. Load errors and exceptions are shown and also yield an empty list.
        ''' </summary>
        Public Shared Function DefinePDFFormFieldsBesuchsbericht(pDA As DataAccess, pstrPrjRepNr As String, pbolIstReparatur As Boolean) As List(Of FormFieldContent)
            Try
                Dim prjVormaske As IVormaske = Nothing
                Dim besuchsbericht As IBesuchsbericht = Nothing
                Dim strErrMsg As String = ""

                If pbolIstReparatur Then
                    Dim repVormaskeRepository As New RepVormaskeRepository(pDA)
                    prjVormaske = repVormaskeRepository.GetByRepNr(pstrPrjRepNr, strErrMsg)
                Else
                    Dim prjVormaskeRepository As New PrjVormaskeRepository(pDA)
                    prjVormaske = prjVormaskeRepository.GetByPrjNr(pstrPrjRepNr, strErrMsg)
                End If
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim title As String = "Fehler beim Laden der Projekt-Daten PrjRepNr: " & If(pbolIstReparatur, "R", "P") & pstrPrjRepNr
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If
                If IsNothing(prjVormaske) Then Return New List(Of FormFieldContent)

                ' Besuchsbericht laden
                If pbolIstReparatur Then
                    ' The report repository is chosen by the same repair flag as the header.
                    Dim besuchsberichtRepository As New RepBesuchsberichtRepository(pDA)
                    besuchsbericht = besuchsberichtRepository.GetByRepNr(pstrPrjRepNr, strErrMsg)
                Else
                    Dim besuchsberichtRepository As New PrjBesuchsberichtRepository(pDA)
                    besuchsbericht = besuchsberichtRepository.GetByPrjNr(pstrPrjRepNr, strErrMsg)
                End If
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim title As String = "Fehler beim Laden der Besuchsbericht-Daten PrjRepNr: " & If(pbolIstReparatur, "R", "P") & pstrPrjRepNr
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If
                If IsNothing(besuchsbericht) Then Return New List(Of FormFieldContent)
                ' alle Mitarbeiter laden:
                Dim ma_Repository As New MitarbStammdatenRepository(pDA)
                Dim mitarbeiters = ma_Repository.GetList(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim title As String = "Fehler beim Laden der Mitarbeiter-Daten."
                    CdMsgBox.ShowMsg(title, "Fehlermeldung", title & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return New List(Of FormFieldContent)
                End If

                Dim formFields As New List(Of FormFieldContent)
                ' Same header block and Bauvorhaben joining as in the work order, so "Bauvorhaben"
                ' carries the site address plus a "Tel.: " line when a phone is stored.
                formFields.AddRange(DefinePDFFormFieldsPrjRepVor(pDA, prjVormaske, "Auftraggeber", "Auftraggeber", "Auftraggeber", True, 0))

                Dim File As New PdfFileContent
                AddFormFieldValue(File, "Reparatur", If(pbolIstReparatur, "Ja", "Nein"))
                Dim strBauvorhaben As String = formFields.FirstOrDefault(Function(ff) String.Equals(ff.Name, "Bauvorhaben_Adresse"))?.Value
                Dim strBauvorhabenTel As String = formFields.FirstOrDefault(Function(ff) String.Equals(ff.Name, "Bauvorhaben_Telefon"))?.Value
                If Not String.IsNullOrEmpty(strBauvorhabenTel) Then
                    If Not String.IsNullOrEmpty(strBauvorhaben) Then strBauvorhaben &= vbNewLine
                    strBauvorhaben &= "Tel.: " & strBauvorhabenTel
                End If
                AddFormFieldValue(File, "Bauvorhaben", strBauvorhaben)
                ' Here "Bemerkung" and "auszuführende Arbeiten" come from the report's Notizen and
                ' Information, and "DruckDatum" from its Erfassungsdatum. There is no ASCII
                ' variant of the work field name and no Fahrtpauschale.
                AddFormFieldValue(File, "Bemerkung", besuchsbericht.Notizen)
                AddFormFieldValue(File, "auszuführende Arbeiten", besuchsbericht.Information)
                AddFormFieldValue(File, "DruckDatum", If(besuchsbericht.Erfassungsdatum Is Nothing, String.Empty, besuchsbericht.Erfassungsdatum.Value.ToString("dd.MM.yyyy")))

                ' Tabelle Zeitliche Aufwand: alten Code in Einzelfelder umwandeln
                ' Array aufteilen für jede Spalte in mehrere Liste
                ' Mehrere For-Schleiffen zum Ausfüllen der Spalten

                Dim lstZeitaufwandMitarbeiter As List(Of String) = besuchsbericht.Mitarbeiter.TrimEnd("Þ"c).Split("Þ"c).ToList
                ' Unlike the work order's Zeit text, every cell of Mitarbeiter is an employee
                ' name, so "m1Þm2Þ" fills rows 1 and 2.
                For i As Integer = 0 To lstZeitaufwandMitarbeiter.Count - 1
                    Dim strZeitaufwandMitarbeiter As String = lstZeitaufwandMitarbeiter(i)
                    AddFormFieldValue(File, "Zeitaufwand_Mitarbeiter", strZeitaufwandMitarbeiter, i + 1)
                Next

                Dim lstMitarbeiterNames As List(Of String) = (From m In mitarbeiters
                                                              Order By m.Name1
                                                              Select m.Name1).ToList()
                ' Same dropdown options and option-number matching as in the work order.
                For i As Integer = 0 To lstMitarbeiterNames.Count - 1
                    For j As Integer = 0 To lstMitarbeiterNames.Count - 1
                        File.AddFormFieldOption("Zeitaufwand_Mitarbeiter" & (i + 1).ToString, lstMitarbeiterNames(j), (j + 1).ToString)
                    Next
                Next
                For i As Integer = 0 To lstZeitaufwandMitarbeiter.Count - 1
                    Dim strZeitaufwandMitarbeiter As String = lstZeitaufwandMitarbeiter(i)
                    Dim indexNames As Integer = lstMitarbeiterNames.FindIndex(Function(str) String.Equals(str, strZeitaufwandMitarbeiter, StringComparison.InvariantCultureIgnoreCase))
                    If indexNames >= 0 Then
                        File.AddFormFieldValue("Zeitaufwand_Mitarbeiter" & (i + 1).ToString, (indexNames + 1).ToString)
                    End If
                Next

                ' Only row 1 gets a date and time, both taken from the appointment. The time goes
                ' into "Zeitaufwand_Stunden" as "HH:mm" on a 24-hour clock.
                AddFormFieldValue(File, "Zeitaufwand_Datum", If(besuchsbericht.TerminDatum Is Nothing, String.Empty, besuchsbericht.TerminDatum.Value.ToString("dd.MM.yyyy")), 1)
                AddFormFieldValue(File, "Zeitaufwand_Stunden", If(besuchsbericht.TerminUhrzeit Is Nothing, String.Empty, besuchsbericht.TerminUhrzeit.Value.ToString("HH:mm")), 1)

                formFields.AddRange(File.FormFields)

                Return formFields

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                Return New List(Of FormFieldContent)
            End Try
        End Function

        ''' <summary>
        ''' Aus Namen im Format "Name, Vorname" wird "Vorname Name"
        ''' </summary>
        Private Shared Function VornameVorNachname(pstrName As String) As String
            ' Nothing becomes an empty string, so the result is never Nothing.
            Dim str As String = If(pstrName, "")

            ' Only the first comma splits the name: the text before it is the surname and the
            ' trimmed text after it the given names. "Name, Vorname" becomes "Vorname Name", while
            ' a value without a comma is only trimmed. A leading comma gives an empty surname, so
            ' ", Vorname" returns "Vorname" after the final Trim.
            Dim pos As Integer = InStr(str, ",")
            If pos > 0 Then
                Dim Nachname As String = Trim(Left(str, pos - 1))
                str = Trim(Mid(str, pos + 1)) & " " & Nachname
            End If
            Return Trim(str)
        End Function

    End Class
End Namespace
