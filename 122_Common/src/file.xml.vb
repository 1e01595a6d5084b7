' Reads a project list from an XML file into Projekt objects and writes several XML files: a
' device list, a project list, an import protocol and a time list for report processing, and raw
' XML content. All methods are shared and the class keeps no state. Each XML writer deletes any
' existing target file, sets up an indented UTF-8 XmlWriter and writes a dated comment before the
' root element. The project reader tries the full element set first and, if an element is missing,
' retries once with the reduced set. The two report writers group ZeitwertViewModel entries into
' header blocks and link them to their detail rows through running block IDs.
Option Explicit On
Option Strict On
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Xml
Imports Common.VB.Classes
Imports Common.VB.Dialogs.CdMsgBox
Imports DataObjects
Imports ViewModels
Public Class XML

#Region "Members"
#End Region

#Region "Read-Properties"
#End Region

#Region "Write-Properties"
#End Region

#Region "Constructors"
#End Region

#Region "Public Shared - XML-Import"

   ''' <summary>
   ''' List einlesen
   ''' </summary>
   ''' <param name="pstrXMLFile"></param>
   ''' <param name="pProjekte"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function ReadXMLProjekte(ByVal pstrXMLFile As String, ByRef pProjekte As List(Of Projekt),
                                           Optional ByVal pbolFormatOld As Boolean = False) As Integer
      ' A single Try covers loading, conversion and filling the list. A NullReferenceException,
      ' raised when Element returns Nothing for a missing child and .Value is read, triggers the
      ' old-format retry.
      Try

         Dim xmlDoc As XDocument = XDocument.Load(pstrXMLFile)
         Dim projekteListe As List(Of Dictionary(Of String, String))
         ' The old format reads only PrjNr, Suchbegriff and KundeNr2. The dictionaries then lack
         ' Typ, Strasse, PLZ and Ort, which the TryGetValue defaults below fill in.
         If pbolFormatOld Then
            projekteListe = xmlDoc.Descendants("Projekt") _
                               .Select(Function(prjElement) New Dictionary(Of String, String) From {
                                          {"PrjNr", prjElement.Element("PrjNr").Value}, {"Suchbegriff", SynchroData.RemoveSonderzeichen(prjElement.Element("Suchbegriff").Value)},
                                          {"KundeNr2", prjElement.Element("KundeNr2").Value}
                                              }).ToList()
         Else
            ' The new format needs all seven child elements in every Projekt. One missing element
            ' in any project makes the whole file fall back to the old format. ToList forces the
            ' lambdas to run here, inside the Try, before the caller's list is touched.
            projekteListe = xmlDoc.Descendants("Projekt") _
                               .Select(Function(prjElement) New Dictionary(Of String, String) From {
                                          {"PrjNr", prjElement.Element("PrjNr").Value}, {"Suchbegriff", SynchroData.RemoveSonderzeichen(prjElement.Element("Suchbegriff").Value)},
                                          {"KundeNr2", prjElement.Element("KundeNr2").Value},
                                          {"Typ", prjElement.Element("Typ").Value},
                                          {"Strasse", SynchroData.RemoveSonderzeichen(prjElement.Element("Strasse").Value)},
                                          {"PLZ", prjElement.Element("PLZ").Value},
                                          {"Ort", SynchroData.RemoveSonderzeichen(prjElement.Element("Ort").Value)}
                                              }).ToList()
         End If

         ' Clearing happens only after the whole file has parsed, so a format error returns with
         ' the caller's list unchanged.
         pProjekte.Clear()
         For Each prjWerte In projekteListe
            Dim bolRep As Boolean
            ' A leading R marks a repair and is stripped, e.g. "R1234" gives Reparatur True and
            ' PrjNr "1234". "P1234" gives False and "1234". A number with neither prefix is kept
            ' whole and counted as a project.
            Dim strNr As String = prjWerte("PrjNr")
            If strNr.StartsWith("R") Then
               bolRep = True
               strNr = strNr.Substring(1)
            ElseIf strNr.StartsWith("P") Then
               bolRep = False
               strNr = strNr.Substring(1)
            Else
               bolRep = False
            End If

            ' These defaults only take effect for old-format entries: Typ becomes "K" and the
            ' address parts become empty strings.
            Dim strTyp As String = Nothing
            If Not prjWerte.TryGetValue("Typ", strTyp) Then
               strTyp = "K"
            End If
            Dim strStrasse As String = Nothing
            If Not prjWerte.TryGetValue("Strasse", strStrasse) Then
               strStrasse = String.Empty
            End If
            Dim strPLZ As String = Nothing
            If Not prjWerte.TryGetValue("PLZ", strPLZ) Then
               strPLZ = String.Empty
            End If
            Dim strOrt As String = Nothing
            If Not prjWerte.TryGetValue("Ort", strOrt) Then
               strOrt = String.Empty
            End If

            pProjekte.Add(New Projekt With {.PrjNr = strNr, .Suchbegriff = prjWerte("Suchbegriff"), .KundeNr2 = prjWerte("KundeNr2"), .Reparatur = bolRep,
                                            .Typ = strTyp, .Strasse = strStrasse, .PLZ = strPLZ, .Ort = strOrt})
         Next

         Return AppSettings.ReturnValues.XMLSuccess

      Catch ex As System.NullReferenceException
         ' The retry happens at most once. The recursive call passes True, so a second
         ' NullReferenceException returns XMLFormatError instead of recursing again.
         If pbolFormatOld Then Return AppSettings.ReturnValues.XMLFormatError
         Return ReadXMLProjekte(pstrXMLFile, pProjekte, True)

      Catch ex As Exception
         ' Any other failure, such as a missing file or malformed XML, returns XMLFormatError
         ' without trying the old format.
         Return AppSettings.ReturnValues.XMLFormatError
      End Try

   End Function

#End Region

#Region "Public Shared - XML-Export"

   ''' <summary>
   ''' Geräte-Liste schreiben
   ''' </summary>
   ''' <param name="pstrXMLFile"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function WriteXMLFile_GeräteListe(ByVal pstrXMLFile As String,
                                                   pDeviceList As List(Of Registrierung)) As Boolean
      ' Writes a flat device list. Returns True on success; on any exception it shows the error
      ' and returns False.
      Dim strPath As String
      Dim l As Integer

      Try
         ' The old file is deleted first. Then the folder before the last backslash is created if
         ' missing, e.g. "C:\Out\geraete.xml" creates "C:\Out". A bare file name without a
         ' backslash skips folder creation and is written relative to the current directory.
         If File.Exists(pstrXMLFile) Then
            File.Delete(pstrXMLFile)
         End If
         If pstrXMLFile.Contains("\") Then
            l = pstrXMLFile.LastIndexOf("\")
            strPath = pstrXMLFile.Substring(0, l)
            If Not Directory.Exists(strPath) Then
               Directory.CreateDirectory(strPath)
            End If
         End If

         ' Three-space indentation and UTF-8, the same writer settings used by every XML writer in
         ' this class.
         Dim settings As New XmlWriterSettings
         settings.Indent = True
         settings.IndentChars = "   "
         settings.Encoding = Encoding.UTF8

         Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
            With writer
               .WriteStartDocument()
               ' The comment records the generation time as dd.MM.yyyy, HH:mm. Files written in
               ' the same minute get identical comments.
               .WriteComment("Datenaufbereitung Geräte-Liste aus Synchro-Programm (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

               .WriteStartElement("Geraete")
               ' Each Registrierung becomes one Geraet with ID from GeräteID, Name from DeviceName
               ' and Bez from DeviceID. An empty list yields an empty Geraete root.
               For Each registry In pDeviceList

                  .WriteStartElement("Geraet")

                  .WriteStartElement("ID")
                  .WriteString(registry.GeräteID)
                  .WriteEndElement()   'ID

                  .WriteStartElement("Name")
                  .WriteString(registry.DeviceName)
                  .WriteEndElement()   'Name

                  .WriteStartElement("Bez")
                  .WriteString(registry.DeviceID)
                  .WriteEndElement()    'Bez

                  .WriteEndElement()      'Geraet
               Next
               .WriteEndElement()   'Geraete

               'ausgeben
               .Flush()
               .Close()
            End With
         End Using

         ' Assigning to the function name sets the return value that the function hands back when
         ' it ends.
         WriteXMLFile_GeräteListe = True

      Catch ex As Exception
         Call ShowErr(ex, , MessageBoxButton.OK)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Projekte-Liste schreiben
   ''' </summary>
   ''' <param name="pstrXMLFile"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function WriteXMLFile_Projekte(ByVal pstrXMLFile As String,
                                                pProjekte As List(Of Projekt)) As Boolean
      Dim strPath As String
      Dim l As Integer

      Try
         ' File preparation matches the device list: delete the existing file, then create the
         ' parent folder taken from the part before the last backslash.
         If File.Exists(pstrXMLFile) Then
            File.Delete(pstrXMLFile)
         End If
         If pstrXMLFile.Contains("\") Then
            l = pstrXMLFile.LastIndexOf("\")
            strPath = pstrXMLFile.Substring(0, l)
            If Not Directory.Exists(strPath) Then
               Directory.CreateDirectory(strPath)
            End If
         End If

         Dim settings As New XmlWriterSettings
         settings.Indent = True
         settings.IndentChars = "   "
         settings.Encoding = Encoding.UTF8

         Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
            With writer
               .WriteStartDocument()
               .WriteComment("Datenaufbereitung Projekt-Liste aus Synchro-Programm (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

               .WriteStartElement("Projekte")
               ' Each project writes only PrjNr, Suchbegriff and DachAppStatus. No R/P prefix is
               ' added, and KundeNr2, Typ and the address fields are left out, so ReadXMLProjekte
               ' cannot read this output back in the same shape.
               For Each prj In pProjekte

                  .WriteStartElement("Projekt")

                  .WriteStartElement("PrjNr")
                  .WriteString(prj.PrjNr)
                  .WriteEndElement()   'PrjNr

                  .WriteStartElement("Suchbegriff")
                  .WriteString(prj.Suchbegriff)
                  .WriteEndElement()   'Suchbegriff

                  .WriteStartElement("DachAppStatus")
                  .WriteString(prj.DachAppStatus)
                  .WriteEndElement()    'DachAppStatus

                  .WriteEndElement()      'Projekt
               Next
               .WriteEndElement()   'Projekte

               'ausgeben
               .Flush()
               .Close()
            End With
         End Using

         WriteXMLFile_Projekte = True

      Catch ex As Exception
         Call ShowErr(ex, , MessageBoxButton.OK)
         Return False
      End Try

   End Function


   ''' <summary>
   ''' Report-XML-Datei-Import-Protokoll schreiben (über Report-Formularverarbeitung)
   ''' </summary>
   ''' <param name="pstrXMLFile"></param>
   ''' <param name="pImportZeitwerte"></param>
   ''' <remarks></remarks>
   Public Shared Sub WriteXMLFile_Protokoll(ByVal pstrXMLFile As String,
                                            ByVal pImportZeitwerte As List(Of ZeitwertViewModel))
      ' Writes the import protocol. Time slots are grouped by project and day, then by crew, and
      ' all of it is written as flat sibling elements.
      Try

         '1. Check ob Anzahl Mitarbeiter pro PROJEKT/REP-Nr richtig erkannt ist
         Dim zwCheckMitarbListen As New Dictionary(Of ZeitwertViewModel, Dictionary(Of String, Object))
         ' Entries with equal PrjNr, Reparatur, Beginn and Ende count as one time slot worked by
         ' several employees. The first such entry becomes the key; later matches only raise its
         ' count and append names.
         For Each zwProtokoll In pImportZeitwerte
            ' The lookup scans the keys linearly, so matching is by these four field values, not
            ' by the dictionary's own key comparison.
            Dim zw As ZeitwertViewModel = zwCheckMitarbListen.Keys.
               FirstOrDefault(Function(x) x.PrjNr = zwProtokoll.PrjNr AndAlso x.Reparatur = zwProtokoll.Reparatur AndAlso
                                          x.Beginn = zwProtokoll.Beginn AndAlso x.Ende = zwProtokoll.Ende)

            If IsNothing(zw) Then
               zw = zwProtokoll
               zwCheckMitarbListen.Add(zw, New Dictionary(Of String, Object) From {{"MitarbAnz", 0}, {"MitarbNamen", String.Empty}})
            End If
            Dim iAnz As Integer = CInt(zwCheckMitarbListen(zw)("MitarbAnz")) + 1
            zwCheckMitarbListen(zw)("MitarbAnz") = iAnz
            ' Names lose their spaces, get numbered and are joined with two spaces. For example,
            ' entries by "A B" and "C D" for the same slot give MitarbAnz 2 and MitarbNamen "1.AB
            ' 2.CD".
            zwCheckMitarbListen(zw)("MitarbNamen") = CStr(zwCheckMitarbListen(zw)("MitarbNamen")) & If(iAnz > 1, "  ", "") & iAnz.ToString & "." & Replace(zwProtokoll.MitarbeiterName, " ", String.Empty)
         Next

         'nach PrjNr, Rep, Beginn, Ende sortieren
         Dim lisImportZeitwerte As List(Of ZeitwertViewModel) =
            zwCheckMitarbListen.Keys.OrderBy(Function(zw) zw.PrjNr).ThenBy(Function(zw) zw.Reparatur).
            ThenBy(Function(zw) zw.Beginn).ThenBy(Function(zw) zw.Ende).ToList

         'vorhandene Datei löschen
         If File.Exists(pstrXMLFile) Then
            ' Only the keys are sorted and written, so the protocol has one line per slot, and
            ' every later indexer lookup uses an existing key. No folder is created here, so the
            ' target directory must already exist.
            File.Delete(pstrXMLFile)
         End If

         'Einstellungen festlegen
         Dim settings As New XmlWriterSettings
         settings.Indent = True
         settings.IndentChars = "   "
         settings.Encoding = Encoding.UTF8

         'XmlWriter neu erzeugen
         Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
            With writer

               .WriteStartDocument()
               .WriteComment("Datenaufbereitung Import-Protokoll (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

               ' The Report root holds one Variablen element with the import date, followed by
               ' ProjektBlock, MitarbBlock and Lohnwert elements as flat siblings. They are linked
               ' only through ProjektBlockID and MitarbBlockID values, not by nesting.
               .WriteStartElement("Report")

               .WriteStartElement("Variablen")
               .WriteStartElement("ImportDatum")
               .WriteString(Date.Now.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & ")")
               .WriteEndElement() 'ImportDatum
               .WriteEndElement() 'Variablen

               ' This is the loop state: the last project/day key, the two running block counters
               ' and the last crew name string.
               Dim strPrjRepNrAlt As String = String.Empty
               Dim iProjektBlockID As Integer = 0
               Dim iMitarbBlockID As Integer = 0
               Dim strMitarbNamen As String = String.Empty
               ' The sort by PrjNr, Reparatur, Beginn and Ende places all slots of one project,
               ' repair flag and day next to each other. That is why comparing each entry with the
               ' previous key is enough to find block boundaries.
               For Each zw In lisImportZeitwerte

                  Dim bolMAwechsel As Boolean = False

                  ' The key is the R/P prefix, then PrjNr, then the day as dd.MM.yy. For example,
                  ' repair 55 gives "R55" followed by the date. A changed key opens a ProjektBlock
                  ' and always forces a new MitarbBlock, even when the crew names match the
                  ' previous block.
                  If (If(zw.Reparatur, "R", "P") & zw.PrjNr & zw.Beginn.Date.ToString("dd.MM.yy")) <> strPrjRepNrAlt Then
                     strPrjRepNrAlt = If(zw.Reparatur, "R", "P") & zw.PrjNr & zw.Beginn.Date.ToString("dd.MM.yy")
                     iProjektBlockID += 1
                     bolMAwechsel = True

                     .WriteStartElement("ProjektBlock")   'ProjektBlock

                     .WriteStartElement("ProjektBlockID")
                     .WriteString(iProjektBlockID.ToString)
                     .WriteEndElement()  'ProjektBlockID

                     .WriteStartElement("PrjRepNr")
                     .WriteString((If(zw.Reparatur, "R", "P") & zw.PrjNr))
                     .WriteEndElement()  'PrjRepNr

                     .WriteStartElement("Datum")
                     .WriteString(zw.Beginn.Date.ToString("dd.MM.yy"))
                     .WriteEndElement()  'Datum

                     .WriteStartElement("PrjRepSuchbegriff")
                     .WriteString(zw.PrjSuchbegriff)
                     .WriteEndElement()  'PrjRepSuchbegriff

                     ' Billed hours for the block come from every slot of this project-day. Each
                     ' slot's Arbeitszeit is rounded to two decimals and multiplied by its
                     ' employee count. Slots are skipped if their Lohnart is missing from
                     ' LohnartenStamm or has StundenNichtRechnen set. Example: a 4.0-hour slot
                     ' with 3 employees plus a 1.5-hour slot with one gives 13.5.
                     Dim lisMitarbeiterZeitwerte As List(Of ZeitwertViewModel) = lisImportZeitwerte.FindAll(
                        Function(x) (If(x.Reparatur, "R", "P") & x.PrjNr & x.Beginn.Date.ToString("dd.MM.yy")) = strPrjRepNrAlt)
                     Dim dblStundenVerrechnet As Double = 0
                     If Not IsNothing(lisMitarbeiterZeitwerte) Then
                        For Each zwZuZählen In lisMitarbeiterZeitwerte
                           Dim lohnartEintrag As Lohnart = AppSettings.LohnartenStamm.Find(Function(x) x.Nummer = zwZuZählen.LohnartNr)
                           If Not IsNothing(lohnartEintrag) Then
                              Dim iMitarbeiterAnzahl As Integer = CInt(zwCheckMitarbListen(zwZuZählen)("MitarbAnz"))
                              If Not lohnartEintrag.StundenNichtRechnen Then dblStundenVerrechnet += Math.Round(zwZuZählen.Arbeitszeit, 2) * iMitarbeiterAnzahl
                           End If
                        Next
                     End If

                     .WriteStartElement("StundenVerrechnet")
                     ' The sum is rounded again to two decimals and then formatted by
                     ' DateTimeFunctions.ConvertHoursToHHMMString.
                     .WriteString(DateTimeFunctions.ConvertHoursToHHMMString(Math.Round(dblStundenVerrechnet, 2), False))
                     .WriteEndElement()  'StundenVerrechnet

                     .WriteEndElement()   'ProjektBlock

                  ElseIf CStr(zwCheckMitarbListen(zw)("MitarbNamen")) <> strMitarbNamen Then
                     bolMAwechsel = True
                  End If

                  If bolMAwechsel Then
                     strMitarbNamen = CStr(zwCheckMitarbListen(zw)("MitarbNamen"))
                     iMitarbBlockID += 1

                     .WriteStartElement("MitarbBlock")   'MitarbBlock

                     .WriteStartElement("MitarbBlockID")
                     .WriteString(iMitarbBlockID.ToString)
                     .WriteEndElement()  'MitarbBlockID

                     .WriteStartElement("ProjektBlockID")
                     .WriteString(iProjektBlockID.ToString)
                     .WriteEndElement()  'ProjektBlockID

                     .WriteStartElement("Namen")
                     .WriteString(strMitarbNamen)
                     .WriteEndElement()  'Namen

                     'MA-Block-Stunden berechnen
                     Dim dblStundenGesamt As Double = 0
                     ' The crew total covers every slot of this project-day with exactly this name
                     ' list, not only adjacent ones, so a split crew shows the same total in each
                     ' of its blocks. It adds Arbeitszeit once per slot, without the employee
                     ' multiplier or per-slot rounding used for StundenVerrechnet. A 4.0-hour slot
                     ' with 3 employees adds 4.0 here but 12.0 there.
                     Dim lisMitarbeiterZeitwerte As List(Of ZeitwertViewModel) = lisImportZeitwerte.FindAll(
                        Function(x) (If(x.Reparatur, "R", "P") & x.PrjNr & x.Beginn.Date.ToString("dd.MM.yy")) = strPrjRepNrAlt AndAlso
                                    CStr(zwCheckMitarbListen(x)("MitarbNamen")) = strMitarbNamen)
                     If Not IsNothing(lisMitarbeiterZeitwerte) Then
                        For Each zwZuZählen In lisMitarbeiterZeitwerte
                           Dim lohnartEintrag As Lohnart = AppSettings.LohnartenStamm.Find(Function(x) x.Nummer = zwZuZählen.LohnartNr)
                           If Not IsNothing(lohnartEintrag) AndAlso Not lohnartEintrag.StundenNichtRechnen Then
                              dblStundenGesamt += zwZuZählen.Arbeitszeit
                           End If
                        Next
                     End If

                     .WriteStartElement("StundenGesamt")
                     .WriteString(DateTimeFunctions.ConvertHoursToHHMMString(Math.Round(dblStundenGesamt, 2), False))
                     .WriteEndElement()  'StundenGesamt

                     .WriteEndElement()   'MitarbBlock
                  End If

                  ' Tätigkeit is appended in parentheses when set. In Visual Basic a Nothing
                  ' string compares equal to String.Empty, so Nothing is skipped as well.
                  Dim lohnartBez As String = zw.LohnartBez
                  If zw.Tätigkeit <> String.Empty Then
                     lohnartBez &= " (" & zw.Tätigkeit & ")"
                  End If

                  ' Each slot gets one Lohnwert that points to the current MitarbBlock. Stunden is
                  ' that slot's ArbeitszeitHHMM, not multiplied by the crew size.
                  .WriteStartElement("Lohnwert")   'Lohnwert

                  .WriteStartElement("MitarbBlockID")
                  .WriteString(iMitarbBlockID.ToString)
                  .WriteEndElement()  'MitarbBlockID

                  .WriteStartElement("Stunden")
                  .WriteString(zw.ArbeitszeitHHMM)
                  .WriteEndElement()  'Stunden

                  .WriteStartElement("ZeitKommt")
                  .WriteString(zw.Beginn.ToString("HH:mm"))
                  .WriteEndElement()  'ZeitKommt

                  .WriteStartElement("ZeitGeht")
                  .WriteString(zw.Ende.ToString("HH:mm"))
                  .WriteEndElement()  'ZeitGeht

                  .WriteStartElement("LohnartBezeichnung")
                  .WriteString(lohnartBez)
                  .WriteEndElement()  ' LohnartBezeichnung

                  .WriteEndElement()   'Lohnwert

               Next   'lisImportZeitwerte

               .WriteEndElement()   'Report

               'ausgeben
               .Flush()
               .Close()

            End With
         End Using    'XmlWriter

      Catch ex As Exception
         ' Errors are only reported through ShowErr; being a Sub, it gives the caller no result to
         ' check.
         Call ShowErr(ex, , MessageBoxButton.OK)
      End Try

   End Sub

   ''' <summary>
   ''' Report-XML-Datei-Zeitliste schreiben (über Report-Formularverarbeitung)
   ''' </summary>
   ''' <param name="pstrXMLFile"></param>
   ''' <param name="plisImportZeitwerte"></param>
   ''' <remarks></remarks>
   Public Shared Sub WriteXMLFile_Zeitliste(ByVal pstrXMLFile As String,
                                            ByVal plisImportZeitwerte As List(Of ZeitwertViewModel))
      ' Writes the time list. It has one MitarbBlock per employee name, followed by that
      ' employee's rows, with no grouping by project.
      Try

         If File.Exists(pstrXMLFile) Then
            File.Delete(pstrXMLFile)
         End If

         Dim settings As New XmlWriterSettings
         settings.Indent = True
         settings.IndentChars = "   "
         settings.Encoding = Encoding.UTF8

         Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
            With writer

               .WriteStartDocument()
               .WriteComment("Datenaufbereitung Zeitliste (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

               .WriteStartElement("Report")

               .WriteStartElement("Variablen")
               .WriteStartElement("ImportDatum")
               .WriteString(Date.Now.ToString("dd.MM.yy") & " (" & Date.Now.ToString("HH:mm") & ")")
               .WriteEndElement() 'ImportDatum
               .WriteEndElement() 'Variablen

               ' The start value Nothing makes the first entry open a block when its name is a
               ' string. A first entry whose MitarbeiterName is Nothing equals it, opens no block
               ' and gets MitarbBlockID 0.
               Dim strMitarbNamenAlt As String = Nothing
               Dim iMitarbBlockID As Integer = 0
               ' Sorting by name, then Beginn and Ende, keeps each employee's rows together, so
               ' each name opens one block.
               Dim lisImportZeitwerte As List(Of ZeitwertViewModel) = plisImportZeitwerte _
                  .OrderBy(Function(z) z.MitarbeiterName) _
                  .ThenBy(Function(z) z.Beginn) _
                  .ThenBy(Function(z) z.Ende) _
                  .ToList
               For Each wert In lisImportZeitwerte
                  If Not String.Equals(wert.MitarbeiterName, strMitarbNamenAlt) Then
                     strMitarbNamenAlt = wert.MitarbeiterName
                     iMitarbBlockID += 1

                     Dim lisMitarbeiterZeiten As List(Of ZeitwertViewModel) =
                        lisImportZeitwerte.FindAll(Function(z) String.Equals(z.MitarbeiterName, strMitarbNamenAlt))
                     ' The total is the sum of raw Arbeitszeit over all of this employee's
                     ' entries, with no Lohnart filter, unlike the protocol. For example, 7.5 and
                     ' 0.25 give 7.75 hours. The "0.00" texts use the current culture's decimal
                     ' separator.
                     Dim dblStundenGesamt As Double = lisMitarbeiterZeiten.Sum(Function(item) item.Arbeitszeit)

                     .WriteStartElement("MitarbBlock")

                     .WriteStartElement("MitarbBlockID")
                     .WriteString(iMitarbBlockID.ToString)
                     .WriteEndElement() 'MitarbBlockID

                     .WriteStartElement("Namen")
                     .WriteString(wert.MitarbeiterName)
                     .WriteEndElement() 'Namen

                     .WriteStartElement("StundenGesamt")
                     .WriteString(DateTimeFunctions.ConvertHoursToHHMMString(Math.Round(dblStundenGesamt, 2), False))
                     .WriteEndElement() 'StundenGesamt

                     .WriteStartElement("StundenGesamtDec")
                     .WriteString(dblStundenGesamt.ToString("0.00"))
                     .WriteEndElement() 'StundenGesamtDec

                     .WriteEndElement() 'MitarbBlock
                  End If

                  .WriteStartElement("Lohnwert")

                  .WriteStartElement("MitarbBlockID")
                  .WriteString(iMitarbBlockID.ToString)
                  .WriteEndElement() 'MitarbBlockID

                  .WriteStartElement("Datum")
                  ' The date here includes the full year (dd.MM.yyyy), unlike the two-digit year
                  ' used in the protocol.
                  .WriteString(wert.Beginn.ToString("dd.MM.yyyy"))
                  .WriteEndElement() 'Datum

                  .WriteStartElement("Stunden")
                  .WriteString(wert.ArbeitszeitHHMM)
                  .WriteEndElement() 'Stunden

                  .WriteStartElement("ZeitKommt")
                  .WriteString(wert.Beginn.ToString("HH:mm"))
                  .WriteEndElement() 'ZeitKommt

                  .WriteStartElement("ZeitGeht")
                  .WriteString(wert.Ende.ToString("HH:mm"))
                  .WriteEndElement() 'ZeitGeht

                  .WriteStartElement("StundenDec")
                  .WriteString(wert.Arbeitszeit.ToString("0.00"))
                  .WriteEndElement() 'StundenDec

                  .WriteStartElement("LohnartBezeichnung")
                  .WriteString(wert.LohnartBez)
                  .WriteEndElement() 'LohnartBezeichnung

                  .WriteStartElement("Projekt")
                  ' Project number and Suchbegriff are written on two lines, separated by
                  ' vbNewLine, without an R/P prefix.
                  .WriteString(wert.PrjNr & vbNewLine & wert.PrjSuchbegriff)
                  .WriteEndElement() 'Projekt

                  .WriteStartElement("Bemerkungen")
                  .WriteString(wert.Bemerkung)
                  .WriteEndElement() 'Bemerkungen

                  .WriteEndElement() 'Lohnwert

               Next  'lisImportZeitwerte

               .WriteEndElement()   'Report

               'ausgeben
               .Flush()
               .Close()

            End With
         End Using    'XmlWriter

      Catch ex As Exception
         Call ShowErr(ex, , MessageBoxButton.OK)
      End Try

   End Sub

   ''' <summary>
   ''' XML-Content schreiben (z.B. für Entwickler-Analyse)
   ''' </summary>
   ''' <param name="pstrXMLFile"></param>
   ''' <param name="pstrXMLContent"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function WriteXMLFile_XMLContent(ByVal pstrXMLFile As String,
                                                  ByVal pstrXMLContent As String) As Boolean
      ' Writes the given string unchanged through FileHelper.WriteAllText, after the same delete
      ' and folder creation as the list writers. Unlike them, it returns False on error without
      ' showing a message.
      Dim strPath As String
      Dim l As Integer

      Try
         If File.Exists(pstrXMLFile) Then
            File.Delete(pstrXMLFile)
         End If
         If pstrXMLFile.Contains("\") Then
            l = pstrXMLFile.LastIndexOf("\")
            strPath = pstrXMLFile.Substring(0, l)
            If Not Directory.Exists(strPath) Then
               Directory.CreateDirectory(strPath)
            End If
         End If

         FileHelper.WriteAllText(pstrXMLFile, pstrXMLContent)
         Return True

      Catch ex As Exception
         Return False
      End Try

   End Function

#End Region

End Class
