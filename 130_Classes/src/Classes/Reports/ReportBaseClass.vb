' Builds, configures and runs report objects from a dictionary of string parameters. CreateReport
' picks a concrete subclass by the Modul code and calls Init, which copies the parameters into
' properties, normalises the mode and may ask the user to pick a report file from a per-company
' formula INI file. ValidateParams then checks the resulting state, and Action dispatches on
' Modus, handling the two formula modes itself and passing every other mode to the subclass's
' Print. The formula file is read by GetFormulaEntries and seeded from the subclass's
' FormulaDefaultEntries by UpdateFormulaDefaultEntries, and both throw when the file is missing.
' Subclasses supply the formula section, the default entries, the supported modes, the default XML
' and the actual printing.
Imports System.IO
Imports System.Reflection
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Namespace Classes.Reports
''' <summary>
''' Properties are filled by Init, which CreateReport runs, and are checked by ValidateParams.
''' Action reads them without checking them again, so a value that is missing there only shows up as
''' an exception caught into a message box.
''' </summary>
Public MustInherit Class ReportBaseClass

#Region "Parameter Const"

    ''' <summary>
    ''' Separates several report file paths inside the ReportFile parameter; GetReportFiles splits
    ''' on it, so "a.lst;b.lst" gives two paths.
    ''' </summary>
    Public Const FileSep As Char = ";"c
    ''' <summary>
    ''' Keys of the parameter dictionary, read by Init and CreateReport through
    ''' Dictionary.TryGetValue, so key case must match whatever comparer the caller's dictionary was
    ''' built with.
    ''' </summary>
    Public Const ParaExportFile = "ExportFile"
    Public Const ParaExportFileFormat = "ExportFileFormat"
    Public Const ParaFirmenNr = "FirmenNr"
    Public Const ParaModul = "Modul"
    Public Const ParaModus = "Modus"
    ''' <summary>
    ''' Alternative key for the export file. Init reads it before ParaExportFile, so when both are
    ''' given the ExportFile value wins.
    ''' </summary>
    Public Const ParaPDF = "PDF"
    Public Const ParaReportFile = "ReportFile"
    ''' <summary>
    ''' Only the value BoolFalse ("0") switches the requirement off; any other value, or no value,
    ''' leaves it on.
    ''' </summary>
    Public Const ParaReportFileRequired = "ReportFileRequired"
    Public Const ParaValAlle = "Alle"
    ''' <summary>
    ''' Special value of the XML parameter, compared without regard to case; Init replaces it with
    ''' the path returned by the subclass's GetDefaultXML.
    ''' </summary>
    Public Const ParaValDefaultXML = "DefaultXML"
    Public Const ParaWinTitle = "WinTitle"
    ''' <summary>
    ''' Also used as the folder name under the application directory in DefaultXMLFilePath.
    ''' </summary>
    Public Const ParaXML = "XML"
    Public Const ParaXMLOut = "XMLOut"

#End Region 'Parameter Const

#Region "Structures"

    ''' <summary>
    ''' String forms of booleans used in parameter values; in this class only BoolFalse is compared
    ''' against, in Init.
    ''' </summary>
    Public Structure BoolCollection
        Public Shared BoolFalse As String = "0"
        Public Shared BoolTrue As String = "1"
    End Structure

    ''' <summary>
    ''' Module codes, one per report class, matched in CreateReport against the lower-cased Modul
    ''' parameter. The fields are Shared rather than Const and GetModulCollectionList reads them
    ''' through reflection, so a new code appears in that list at once but yields no report until
    ''' CreateReport gets a matching Case.
    ''' </summary>
    Public Structure ModulCollection
        Public Shared ModulChefInfoSystem_LaufendeProjekte As String = "7001"
        Public Shared ModulIxtaRex_Wiedervorlage As String = "6001"

        Public Shared ModulCommon_LLView As String = "0003"
        Public Shared ModulCommon_PDF_A4 As String = "0002"
        Public Shared ModulCommon_PDFForm As String = "0001"

        Public Shared ModulPhotoAppSynchro_ImportProtokoll As String = "5001"
        Public Shared ModulPhotoAppSynchro_ImportProtokoll_Mitarbeiter As String = "5002"

        Public Shared ModulWinBZP_AuslastungJahresuebersicht As String = "1003"
        Public Shared ModulWinBZP_Projektuebersicht_A3 As String = "1002"
        Public Shared ModulWinBZP_Projektuebersicht_A4 As String = "1001"

        Public Shared ModulWinControl_Entnahmeschein As String = "4001"
        Public Shared ModulWinControl_GeraeteBarcodeListe As String = "4002"
        Public Shared ModulWinControl_Protokoll As String = "4003"

        Public Shared ModulVelveLor_InfoDBArchitekten As String = "3010"
        Public Shared ModulVelveLor_InfoDBArchitektenBaustellen As String = "3011"
        Public Shared ModulVelveLor_InfoDBKundenInteressenten As String = "3012"
        Public Shared ModulVelveLor_InfoDBKundenInteressentenBaustellen As String = "3013"
        Public Shared ModulVelveLor_InfoDBLieferanten As String = "3014"
        Public Shared ModulVelveLor_InfoDBProjekte As String = "3015"
        Public Shared ModulVelveLor_InfoDBSonstige As String = "3016"
        Public Shared ModulVelveLor_InfoDBSonstigeBaustellen As String = "3017"
        Public Shared ModulVelveLor_KundenDaten As String = "3007"
        Public Shared ModulVelveLor_Mitarbeiter_Adressen As String = "3001"
        Public Shared ModulVelveLor_NachJahrMitarb As String = "3003"
        Public Shared ModulVelveLor_NachMonatMitarb2_Projekte As String = "3006"
        Public Shared ModulVelveLor_NachMonatMitarb2_Ueber As String = "3002"
        Public Shared ModulVelveLor_PrjArbeitsauftrag As String = "3008"
        Public Shared ModulVelveLor_PrjBesuchsbericht As String = "3018"
        Public Shared ModulVelvelor_ProjektEFB221 As String = "3005"
        Public Shared ModulVelvelor_ProjektEFB222 As String = "3004"
        Public Shared ModulVelveLor_RepArbeitsauftrag As String = "3009"
        Public Shared ModulVelveLor_QrCodeCodexAppPro As String = "3020"

        Public Shared ModulWinPlaner_Arbeitseinteilung_A3 As String = "2013"
        Public Shared ModulWinPlaner_Arbeitseinteilung_A4 As String = "2001"
        Public Shared ModulWinPlaner_Arbeitseinteilung_Hoch_A4 As String = "2024"
        Public Shared ModulWinPlaner_Arbeitseinteilung_Wochen_A3 As String = "2014"
        Public Shared ModulWinPlaner_Arbeitseinteilung_Wochen_A4 As String = "2008"
        Public Shared ModulWinPlaner_Bautagebuch1 As String = "2012"
        Public Shared ModulWinPlaner_Bautagebuch2 As String = "2021"
        Public Shared ModulWinPlaner_Bautagebuch3 As String = "2022"
        Public Shared ModulWinPlaner_BildDoku_2Bilder As String = "2003"
        Public Shared ModulWinPlaner_BildDoku_3Bilder As String = "2004"
        Public Shared ModulWinPlaner_BildDoku_4Bilder As String = "2005"
        Public Shared ModulWinPlaner_BildDoku_8Bilder As String = "2006"
        Public Shared ModulWinPlaner_DokumentationArbeitszeit As String = "2019"
        Public Shared ModulWinPlaner_FehlzeitenJahresuebersicht As String = "2002"
        Public Shared ModulWinPlaner_KolonnenUebersicht_Woche_A3 As String = "2017"
        Public Shared ModulWinPlaner_KolonnenUebersicht_Woche_A4 As String = "2016"
        Public Shared ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A3 As String = "2011"
        Public Shared ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A4 As String = "2010"
        Public Shared ModulWinPlaner_MitarbeiterUebersicht_Monat As String = "2009"
        Public Shared ModulWinPlaner_MitarbeiterUebersicht_Quartal As String = "2018"
        Public Shared ModulWinPlaner_ProjektStundenNachweis As String = "2023"
        Public Shared ModulWinPlaner_Tagesplanung As String = "2015"
        Public Shared ModulWinPlaner_Zeitverbrauch As String = "2007"

        Public Shared ModulWinPlaner_ZollListe As String = "2020"

    End Structure

    ''' <summary>
    ''' Mode codes, compared without regard to case everywhere. Init maps a matching parameter onto
    ''' the exact spelling here, and ValidateParams rejects any mode not listed. Action handles U
    ''' and G itself and sends every other mode to Print.
    ''' </summary>
    Public Structure ModusCollection
        Public Shared ModusDesign As String = "D"
        Public Shared ModusExport As String = "E"
        Public Shared ModusForm As String = "F"
        Public Shared ModusGetFormulaEntries As String = "G"
        Public Shared ModusPrint As String = "S"
        Public Shared ModusPrintPreview As String = "P"
        Public Shared ModusUpdateFormula As String = "U"
    End Structure

#End Region 'Structures

#Region "Properties"

    ''' <summary>
    ''' Set only by Action from its arguments, so it holds the position of the current call within
    ''' the batch; the G mode treats an index of 0 or less as the first call.
    ''' </summary>
    Private _ActionIndex As Integer
    Public ReadOnly Property ActionIndex As Integer
        Get
            Return _ActionIndex
        End Get
    End Property

    Private _ActionsCount As Integer
    ''' <summary>
    ''' Total number of Action calls in the batch, as passed by the caller; the base class only
    ''' stores it.
    ''' </summary>
    Public ReadOnly Property ActionsCount As Integer
        Get
            Return _ActionsCount
        End Get
    End Property

    Public ReadOnly Property DefaultReportFilePath As String
        Get
            ' Path.Combine does not resolve "..". For example, VelvelorPath "C:\App" gives
            ' "C:\App\..\WinReport\ReportFiles".
            Return IO.Path.Combine(AppSettings.Instance.VelvelorPath & "\..\WinReport", "ReportFiles")
        End Get
    End Property

    ''' <summary>
    ''' Folder named after ParaXML beside the executable, for example "&lt;application
    ''' folder&gt;\XML".
    ''' </summary>
    Public ReadOnly Property DefaultXMLFilePath As String
        Get
            Return IO.Path.Combine(Global.My.Application.Info.DirectoryPath, ParaXML)
        End Get
    End Property

    Private _ExportFile As String
    Public Property ExportFile() As String
        Get
            Return _ExportFile
        End Get
        Set(ByVal value As String)
            _ExportFile = value
        End Set
    End Property

    Private _ExportFileFormat As String
    ''' <summary>
    ''' Taken verbatim from the parameter; the base class stores it without interpreting it.
    ''' </summary>
    Public Property ExportFileFormat As String
        Get
            Return _ExportFileFormat
        End Get
        Set
            _ExportFileFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' True only in export mode ("E" in any case); ValidateParams then insists on a non-empty
    ''' ExportFile.
    ''' </summary>
    Public Overridable ReadOnly Property ExportFileRequired As Boolean
        Get
            Return UCase(Modus) = UCase(ModusCollection.ModusExport)
        End Get
    End Property

    Private _FirmenNr As Integer
    Public Property FirmenNr As Integer
        Get
            Return _FirmenNr
        End Get
        Set(value As Integer)
            _FirmenNr = value
        End Set
    End Property

    ''' <summary>
    ''' In U and G modes the formula file must be located, so a company number is always needed. In
    ''' other modes it is needed only when no report file was given and the subclass has a formula
    ''' section, because only then does Init fall back to picking a report from the formula file.
    ''' </summary>
    Public Overridable ReadOnly Property FirmenNrRequired As Boolean
        Get
            Select Case UCase(Modus)
                Case UCase(ModusCollection.ModusUpdateFormula), UCase(ModusCollection.ModusGetFormulaEntries)
                    Return True
                Case Else
                    ' Uses the non-short-circuit And, so FormulaSection is evaluated even when
                    ' ReportFile is set.
                    Return String.IsNullOrEmpty(ReportFile) And Not String.IsNullOrEmpty(FormulaSection)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Company-specific INI file under VelvelorPath, with the number padded to three digits. For
    ''' example, FirmenNr 7 gives "...\Listen\cdformula.007" and 1234 gives "cdformula.1234".
    ''' </summary>
    Public ReadOnly Property FormulaFilePath As String
        Get
            Return AppSettings.Instance.VelvelorPath & "\Listen\cdformula." & FirmenNr.ToString("000")
        End Get
    End Property

    ''' <summary>
    ''' Entries the subclass wants in its formula section. The value may be Nothing, which
    ''' GetFormulaEntries treats as an empty list and UpdateFormulaDefaultEntries skips. Each
    ''' entry's OrderId becomes its INI key, and the IsDefault flag of entries read back is matched
    ''' by file name against this list.
    ''' </summary>
    Public MustOverride ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)

    ''' <summary>
    ''' INI section of the formula file that holds this report's entries; an empty value makes
    ''' FirmenNrRequired false outside the U and G modes.
    ''' </summary>
    Public MustOverride ReadOnly Property FormulaSection As String

    Private _Modul As String
    Public Property Modul As String
        Get
            Return _Modul
        End Get
        Set(value As String)
            _Modul = value
        End Set
    End Property

    Private _Modus As String
    Public Property Modus As String
        Get
            Return _Modus
        End Get
        Set(value As String)
            _Modus = value
        End Set
    End Property

    ''' <summary>
    ''' Mode codes this report accepts; GetIsModusSupported compares them with the requested mode
    ''' without regard to case.
    ''' </summary>
    Public MustOverride ReadOnly Property SupportedModes As String()

    Private _ReportFile As String
    Public Property ReportFile As String
        Get
            Return _ReportFile
        End Get
        Set(value As String)
            _ReportFile = value
        End Set
    End Property

    Private _ReportFileRequired As Boolean
    ''' <summary>
    ''' Init sets the backing field to True unless the parameter is "0". U and G modes never need a
    ''' report file because they only work on the formula file.
    ''' </summary>
    Public Overridable ReadOnly Property ReportFileRequired As Boolean
        Get
            Select Case UCase(Modus)
                Case UCase(ModusCollection.ModusUpdateFormula),
                     UCase(ModusCollection.ModusGetFormulaEntries)
                    Return False
                Case Else
                    Return _ReportFileRequired
            End Select
        End Get
    End Property

    Private _WinTitle As String
    Public Property WinTitle As String
        Get
            Return _WinTitle
        End Get
        Set(value As String)
            _WinTitle = value
        End Set
    End Property

    Private _XML As String
    Public Property XML As String
        Get
            Return _XML
        End Get
        Set(value As String)
            _XML = value
        End Set
    End Property

    Private _XMLOut As String
    Public Property XMLOut As String
        Get
            Return _XMLOut
        End Get
        Set(value As String)
            _XMLOut = value
        End Set
    End Property

    ''' <summary>
    ''' Only G mode writes the formula entries to a file, so only that mode needs XMLOut.
    ''' </summary>
    Public Overridable ReadOnly Property XMLOutRequired As Boolean
        Get
            Return UCase(Modus) = UCase(ModusCollection.ModusGetFormulaEntries)
        End Get
    End Property

    ''' <summary>
    ''' The base class takes no XML input; a subclass overrides this to make ValidateParams require
    ''' an existing XML file.
    ''' </summary>
    Public Overridable ReadOnly Property XMLRequired As Boolean
        Get
            Return False
        End Get
    End Property

#End Region 'Properties

#Region "Constructors"

    ''' <summary>
    ''' Protected, so instances come from subclasses, normally through CreateReport, whose Init call
    ''' fills the properties after the subclass constructor has run.
    ''' </summary>
    Protected Sub New()

    End Sub

#End Region 'Constructors

#Region "Public Methods"

    ''' <summary>
    ''' Result of Action. Error is the starting value in Action and stays in place when an exception
    ''' is caught. Action never sets OkPrinted or Abort itself, so those values can only come from a
    ''' subclass's Print.
    ''' </summary>
    Public Enum EnumActionResult
        [Error] = -1
        Ok = 0
        OkPrinted = 1
        Abort = 2
    End Enum

    ''' <summary>
    ''' Runs the report in its current mode. The index and count are stored first so that Print and
    ''' the G branch can read them. Exceptions are shown in a message box and turn into Error
    ''' instead of propagating.
    ''' </summary>
    Public Function Action(pintActionIndex As Integer, pintActionsCount As Integer) As EnumActionResult
        Dim enmReturn As EnumActionResult = EnumActionResult.Error

        Try
            _ActionIndex = pintActionIndex
            _ActionsCount = pintActionsCount

            Select Case UCase(Modus)

                Case UCase(ModusCollection.ModusUpdateFormula)
                    UpdateFormulaDefaultEntries()
                    enmReturn = EnumActionResult.Ok

                Case UCase(ModusCollection.ModusGetFormulaEntries)
                    Dim lstEntries As List(Of ReportFile) = GetFormulaEntries()
                    ' An empty list means the section holds no entries yet, so the defaults are
                    ' written and the file is read once more; if the defaults are empty too, an
                    ' empty list is written.
                    If lstEntries.Count = 0 Then
                        UpdateFormulaDefaultEntries()
                        lstEntries = GetFormulaEntries()
                    End If
                    ' Only the first call of a batch (index 0 or less) deletes an existing output
                    ' file; later calls leave it in place when WriteXML runs. An empty XMLOut
                    ' fails File.Exists, so nothing is deleted.
                    If File.Exists(XMLOut) And ActionIndex <= 0 Then File.Delete(XMLOut)
                    Global.Common.VB.Classes.Reporting.ReportFile.WriteXML(XMLOut, lstEntries, True)
                    enmReturn = EnumActionResult.Ok

                Case Else
                    ' All other modes, including unknown ones, go to the subclass. Action does not
                    ' consult SupportedModes itself; ValidateParams does that.
                    enmReturn = Print()

            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return enmReturn
    End Function

    ''' <summary>
    ''' Factory. It returns Nothing when the Modul key is absent or matches no Case, and also when a
    ''' constructor throws, after showing the error. The parameter is lower-cased before matching,
    ''' so its case does not matter.
    ''' </summary>
    Public Shared Function CreateReport(pParamsDict As Dictionary(Of String, String)) As ReportBaseClass
        Dim objReturn As ReportBaseClass = Nothing

        Try
            Dim objReport As ReportBaseClass = Nothing
            Dim strValue As String = ""
            If Not pParamsDict.TryGetValue(ParaModul, strValue) Then Exit Try
            ' For example, Modul "2015" selects ReportWinPlaner_Tagesplanung and Modul "3001"
            ' selects ReportVelveLor_Mitarbeiter_Adressen.
            Dim strModul As String = strValue.ToLower
            Select Case strModul
                Case ModulCollection.ModulCommon_PDFForm.ToLower
                    objReport = New Reports.Common.ReportCommon_PDFForm
                Case ModulCollection.ModulCommon_PDF_A4.ToLower
                    objReport = New Reports.Common.ReportCommon_PDF_A4
                Case ModulCollection.ModulCommon_LLView.ToLower
                    objReport = New Reports.Common.ReportCommon_LLView

                Case ModulCollection.ModulWinBZP_Projektuebersicht_A4.ToLower
                    objReport = New Reports.WinBZP.Projektuebersicht.ReportWinBZP_Projektuebersicht_A4
                Case ModulCollection.ModulWinBZP_Projektuebersicht_A3.ToLower
                    objReport = New Reports.WinBZP.Projektuebersicht.ReportWinBZP_Projektuebersicht_A3
                Case ModulCollection.ModulWinBZP_AuslastungJahresuebersicht.ToLower
                    objReport = New Reports.WinBZP.ReportWinBZP_AuslastungJahresuebersicht

                Case ModulCollection.ModulWinPlaner_Arbeitseinteilung_A4.ToLower
                    objReport = New Reports.WinPlaner.Arbeitseinteilung.ReportWinPlaner_Arbeitseinteilung_A4
                Case ModulCollection.ModulWinPlaner_Arbeitseinteilung_A3.ToLower
                    objReport = New Reports.WinPlaner.Arbeitseinteilung.ReportWinPlaner_Arbeitseinteilung_A3
                Case ModulCollection.ModulWinPlaner_FehlzeitenJahresuebersicht.ToLower
                    objReport = New Reports.WinPlaner.ReportWinPlaner_FehlzeitenJahresuebersicht
                Case ModulCollection.ModulWinPlaner_BildDoku_2Bilder.ToLower
                    objReport = New Reports.WinPlaner.BildDoku.ReportWinPlaner_BildDoku_2Bilder
                Case ModulCollection.ModulWinPlaner_BildDoku_3Bilder.ToLower
                    objReport = New Reports.WinPlaner.BildDoku.ReportWinPlaner_BildDoku_3Bilder
                Case ModulCollection.ModulWinPlaner_BildDoku_4Bilder.ToLower
                    objReport = New Reports.WinPlaner.BildDoku.ReportWinPlaner_BildDoku_4Bilder
                Case ModulCollection.ModulWinPlaner_BildDoku_8Bilder.ToLower
                    objReport = New Reports.WinPlaner.BildDoku.ReportWinPlaner_BildDoku_8Bilder
                Case ModulCollection.ModulWinPlaner_Zeitverbrauch.ToLower
                    objReport = New Reports.WinPlaner.ReportWinPlaner_Zeitverbrauch
                Case ModulCollection.ModulWinPlaner_Arbeitseinteilung_Wochen_A4.ToLower
                    objReport = New Reports.WinPlaner.Arbeitseinteilung_Wochen.ReportWinPlaner_Arbeitseinteilung_Wochen_A4
                Case ModulCollection.ModulWinPlaner_Arbeitseinteilung_Wochen_A3.ToLower
                    objReport = New Reports.WinPlaner.Arbeitseinteilung_Wochen.ReportWinPlaner_Arbeitseinteilung_Wochen_A3
                Case ModulCollection.ModulWinPlaner_Tagesplanung.ToLower
                    objReport = New ReportWinPlaner_Tagesplanung
                Case ModulCollection.ModulWinPlaner_KolonnenUebersicht_Woche_A4.ToLower
                    objReport = New Reports.WinPlaner.KolonnenUebersicht_Woche.ReportWinPlaner_KolonnenUebersicht_Woche_A4
                Case ModulCollection.ModulWinPlaner_KolonnenUebersicht_Woche_A3.ToLower
                    objReport = New Reports.WinPlaner.KolonnenUebersicht_Woche.ReportWinPlaner_KolonnenUebersicht_Woche_A3
                Case ModulCollection.ModulWinPlaner_MitarbeiterUebersicht_Monat.ToLower
                    objReport = New Reports.WinPlaner.ReportWinPlaner_MitarbeiterUebersicht_Monat
                Case ModulCollection.ModulWinPlaner_MitarbeiterUebersicht_Quartal.ToLower
                    objReport = New Reports.WinPlaner.ReportWinPlaner_MitarbeiterUebersicht_Quartal
                Case ModulCollection.ModulWinPlaner_DokumentationArbeitszeit.ToLower
                    objReport = New Reports.WinPlaner.DokumentationArbeitszeit.ReportWinPlaner_DokumentationArbeitszeit
                Case ModulCollection.ModulWinPlaner_ZollListe.ToLower
                    objReport = New Reports.WinPlaner.ZollListe.ReportWinPlaner_ZollListe
                Case ModulCollection.ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A4.ToLower
                    objReport = New Reports.WinPlaner.MitarbeiterStandardprojektuebersicht.ReportWinPlaner_MitarbeiterStandardprojektuebersicht_A4
                Case ModulCollection.ModulWinPlaner_MitarbeiterStandardprojektuebersicht_A3.ToLower
                    objReport = New Reports.WinPlaner.MitarbeiterStandardprojektuebersicht.ReportWinPlaner_MitarbeiterStandardprojektuebersicht_A3
                Case ModulCollection.ModulWinPlaner_Bautagebuch1.ToLower
                    objReport = New Reports.WinPlaner.Bautagebuch.ReportWinPlaner_Bautagebuch1
                Case ModulCollection.ModulWinPlaner_Bautagebuch2.ToLower
                    objReport = New Reports.WinPlaner.Bautagebuch.ReportWinPlaner_Bautagebuch2
                Case ModulCollection.ModulWinPlaner_Bautagebuch3.ToLower
                    objReport = New Reports.WinPlaner.Bautagebuch.ReportWinPlaner_Bautagebuch3
                Case ModulCollection.ModulWinPlaner_ProjektStundenNachweis.ToLower
                    objReport = New Reports.WinPlaner.ReportWinPlaner_ProjektStundenNachweis
                Case ModulCollection.ModulWinPlaner_Arbeitseinteilung_Hoch_A4.ToLower
                    objReport = New Reports.WinPlaner.Arbeitseinteilung.ReportWinPlaner_Arbeitseinteilung_Hoch_A4

                Case ModulCollection.ModulVelveLor_Mitarbeiter_Adressen.ToLower
                    objReport = New Reports.VelveLor.ReportVelveLor_Mitarbeiter_Adressen
                Case ModulCollection.ModulVelveLor_NachMonatMitarb2_Ueber.ToLower
                    objReport = New Reports.VelveLor.NachMonatMitarb2.ReportVelveLor_NachMonatMitarb2_Ueber
                Case ModulCollection.ModulVelveLor_NachMonatMitarb2_Projekte.ToLower
                    objReport = New Reports.VelveLor.NachMonatMitarb2.ReportVelveLor_NachMonatMitarb2_Projekte
                Case ModulCollection.ModulVelveLor_NachJahrMitarb.ToLower
                    objReport = New Reports.VelveLor.ReportVelveLor_NachJahrMitarb
                Case ModulCollection.ModulVelvelor_ProjektEFB222.ToLower
                    objReport = New Reports.VelveLor.ReportVelveLor_ProjektEFB222
                Case ModulCollection.ModulVelvelor_ProjektEFB221.ToLower
                    objReport = New Reports.VelveLor.ReportVelveLor_ProjektEFB221
                Case ModulCollection.ModulVelveLor_KundenDaten.ToLower
                    objReport = New Reports.VelveLor.ReportVelveLor_KundenDaten
                Case ModulCollection.ModulVelveLor_PrjArbeitsauftrag.ToLower
                    objReport = New Reports.VelveLor.Arbeitsauftrag.ReportVelveLor_PrjArbeitsauftrag
                Case ModulCollection.ModulVelveLor_RepArbeitsauftrag.ToLower
                    objReport = New Reports.VelveLor.Arbeitsauftrag.ReportVelveLor_RepArbeitsauftrag
                Case ModulCollection.ModulVelveLor_InfoDBArchitekten.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBArchitekten
                Case ModulCollection.ModulVelveLor_InfoDBArchitektenBaustellen.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBArchitektenBaustellen
                Case ModulCollection.ModulVelveLor_InfoDBKundenInteressenten.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBKundenInteressenten
                Case ModulCollection.ModulVelveLor_InfoDBKundenInteressentenBaustellen.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBKundenInteressentenBaustellen
                Case ModulCollection.ModulVelveLor_InfoDBLieferanten.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBLieferanten
                Case ModulCollection.ModulVelveLor_InfoDBProjekte.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBProjekte
                Case ModulCollection.ModulVelveLor_InfoDBSonstige.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBSonstige
                Case ModulCollection.ModulVelveLor_InfoDBSonstigeBaustellen.ToLower
                    objReport = New Reports.VelveLor.InfoDB.ReportVelveLor_InfoDBSonstigeBaustellen

                Case ModulCollection.ModulWinControl_Entnahmeschein.ToLower
                    objReport = New Reports.WinControl.ReportWinControl_Entnahmeschein
                Case ModulCollection.ModulWinControl_GeraeteBarcodeListe.ToLower
                    objReport = New Reports.WinControl.ReportWinControl_GeraeteBarcodeListe
                Case ModulCollection.ModulWinControl_Protokoll.ToLower
                    objReport = New Reports.WinControl.ReportWinControl_Protokoll

                Case ModulCollection.ModulPhotoAppSynchro_ImportProtokoll.ToLower
                    objReport = New Reports.PhotoAppSynchro.ReportPhotoAppSynchro_ImportProtokoll
                Case ModulCollection.ModulPhotoAppSynchro_ImportProtokoll_Mitarbeiter.ToLower
                    objReport = New Reports.PhotoAppSynchro.ReportPhotoAppSynchro_ImportProtokoll_Mitarbeiter

                Case ModulCollection.ModulIxtaRex_Wiedervorlage.ToLower
                    objReport = New Reports.IxtaRex.ReportIxtaRex_Wiedervorlage

                Case ModulCollection.ModulChefInfoSystem_LaufendeProjekte
                    objReport = New Reports.ChefInfoSystem.ReportChefInfoSystem_LaufendeProjekte

                Case ModulCollection.ModulVelveLor_PrjBesuchsbericht
                    objReport = New Reports.VelveLor.Besuchsbericht.ReportVelveLor_PrjBesuchsbericht

                Case ModulCollection.ModulVelveLor_QrCodeCodexAppPro
                    objReport = New Reports.VelveLor.ReportVelveLor_QrCodeCodexAppPro
            End Select
            ' Init runs only on a created report and catches its own exceptions, so a report is
            ' returned even if some parameters failed to load; ValidateParams then reports what is
            ' missing.
            If Not IsNothing(objReport) Then objReport.Init(pParamsDict)
            objReturn = objReport
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return objReturn
    End Function

    ''' <summary>
    ''' Finds the report file to use when none was passed. Without a positive company number no
    ''' formula file can be named, so the result is an empty string. A single entry is taken without
    ''' asking; several entries make the user choose by name in a dialog with the first entry
    ''' preselected. Exceptions, such as a missing formula file, are shown and give an empty string.
    ''' </summary>
    Public Overridable Function GetDefaultReportFile() As String
        Dim strReturn As String = ""

        Try
            If FirmenNr <= 0 Then Exit Try

            Dim lstEntries As List(Of ReportFile) = GetFormulaEntries()
            If lstEntries.Count = 0 Then
                UpdateFormulaDefaultEntries()
                lstEntries = GetFormulaEntries()
            End If

            If lstEntries.Count = 1 Then
                strReturn = lstEntries(0).ReportFilePath
                Exit Try
            Else
                If lstEntries.Count > 0 Then
                    Dim strEntries = (From r In lstEntries Select r.ReportName).ToList
                    ' The returned index picks directly from lstEntries, whose order matches the
                    ' list of names shown in the dialog.
                    Dim nSelectedIndex = CdMsgBox.ShowOpt("Bitte wählen Sie das Formular aus", "Formular-Auswahl", strEntries, 0, System.Windows.MessageBoxImage.None)
                    strReturn = lstEntries(nSelectedIndex).ReportFilePath
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return strReturn
    End Function

    ''' <summary>
    ''' Reads this report's entries from its formula section. Keys "1" to "50" are probed in order
    ''' and missing or empty keys are skipped, so gaps are allowed and keys above 50 are never read.
    ''' Throws FileNotFoundException when the formula file does not exist and leaves the handling to
    ''' the caller.
    ''' </summary>
    Protected Function GetFormulaEntries() As List(Of ReportFile)
        Dim lstEntries As New List(Of ReportFile)

        If Not File.Exists(FormulaFilePath) Then Throw New FileNotFoundException("Formular-Datei nicht gefunden!", FormulaFilePath)

        Dim lstDefaultEntries As List(Of ReportFile) = If(FormulaDefaultEntries, New List(Of ReportFile))
        For n = 1 To 50
            Dim strValue = IniFileHelper.ReadFromIni(FormulaSection, n.ToString, "", FormulaFilePath)
            If String.IsNullOrEmpty(strValue) Then Continue For

            ' The value layout is "name,path[,flag]", and only the first two parts are read. A
            ' value without a comma makes strValueParts(1) throw IndexOutOfRangeException, which
            ' ends the whole read. The path is passed through PathHelper.ChangeDrive against
            ' VelvelorPath and trimmed afterwards.
            Dim strValueParts = strValue.Split(","c)
            Dim objEntry As New ReportFile With {
                .OrderId = n,
                .ReportName = Trim(strValueParts(0)),
                .ReportFilePath = Trim(PathHelper.ChangeDrive(strValueParts(1), False, AppSettings.Instance.VelvelorPath)),
                .ReportModul = Modul,
                .ReportModulSectionName = FormulaSection
            }
            ' IsDefault is not taken from the stored flag but recomputed. An entry counts as
            ' default when its bare file name matches the file name of any FormulaDefaultEntries
            ' item, ignoring case and surrounding spaces and whatever folder either one lies in,
            ' so "D:\x\PLAN.lst" matches a default "C:\y\plan.lst".
            Dim rp = UCase(Trim(IO.Path.GetFileName(objEntry.ReportFilePath)))
            objEntry.IsDefault = Not IsNothing(lstDefaultEntries.FirstOrDefault(Function(r) UCase(Trim(IO.Path.GetFileName(r.ReportFilePath))) = rp))
            lstEntries.Add(objEntry)
        Next

        Return lstEntries
    End Function

    ''' <summary>
    ''' An empty or Nothing mode is never supported. FirstOrDefault returns Nothing when no mode
    ''' matches, and String.IsNullOrEmpty turns that into False.
    ''' </summary>
    Public Function GetIsModusSupported(pstrModus As String) As Boolean
        If String.IsNullOrEmpty(pstrModus) Then Return False

        Return Not String.IsNullOrEmpty(SupportedModes.FirstOrDefault(Function(s) UCase(s) = UCase(pstrModus)))
    End Function

    ''' <summary>
    ''' Reads the public Shared fields of ModulCollection through reflection; GetFields does not
    ''' guarantee declaration order, so callers should not rely on the order of the list.
    ''' </summary>
    Public Shared Function GetModulCollectionList() As List(Of String)
        Dim lstReturn As New List(Of String)

        Dim fis As FieldInfo() = GetType(ModulCollection).GetFields()
        For Each fi In fis
            lstReturn.Add(CStr(fi.GetValue(Nothing)))
        Next

        Return lstReturn
    End Function

    ''' <summary>
    ''' Same reflection approach for the mode codes. Init and ValidateParams use this list, so a new
    ''' ModusCollection field is accepted there with no further changes.
    ''' </summary>
    Public Shared Function GetModusCollectionList() As List(Of String)
        Dim lstReturn As New List(Of String)

        Dim fis As FieldInfo() = GetType(ModusCollection).GetFields()
        For Each fi In fis
            lstReturn.Add(CStr(fi.GetValue(Nothing)))
        Next

        Return lstReturn
    End Function

    ''' <summary>
    ''' Splits ReportFile on FileSep without trimming or dropping empty parts, so "a.lst;" yields
    ''' "a.lst" and an empty entry, which ValidateParams then reports as not found. An empty
    ''' ReportFile gives an empty array.
    ''' </summary>
    Public Function GetReportFiles() As String()
        Dim strReturn As String() = {}
        If Not String.IsNullOrEmpty(ReportFile) Then strReturn = ReportFile.Split(ReportBaseClass.FileSep)
        Return strReturn
    End Function

    ''' <summary>
    ''' Copies parameters into properties, resetting each one first so that a missing key leaves an
    ''' empty or default value. Modul, Modus and FirmenNr must be set before GetDefaultReportFile
    ''' runs, because the formula file path and its entries depend on them. An exception is shown
    ''' and stops the remaining assignments.
    ''' </summary>
    Protected Overridable Sub Init(pParamsDict As Dictionary(Of String, String))

        Try

            Dim strValue As String = ""
            Dim nValue As Integer = 0

            Modul = ""
            If pParamsDict.TryGetValue(ReportBaseClass.ParaModul, strValue) Then Modul = strValue

            Modus = ""
            ' A mode matching a ModusCollection code in any case is stored in the code's own
            ' spelling, so "p" becomes "P"; an unknown value is kept as given for ValidateParams
            ' to reject.
            If pParamsDict.TryGetValue(ReportBaseClass.ParaModus, strValue) Then Modus = If(GetModusCollectionList.Find(Function(s) UCase(s) = UCase(strValue)), strValue)
            ' With the DesignModeAlways setting, print preview becomes design mode, but only for
            ' reports that support design.
            If AppSettings.Instance.DesignModeAlways AndAlso
               UCase(Modus) = UCase(ModusCollection.ModusPrintPreview) AndAlso
               GetIsModusSupported(ModusCollection.ModusDesign) Then
                Modus = ModusCollection.ModusDesign
            End If

            ExportFileFormat = ""
            If pParamsDict.TryGetValue(ParaExportFileFormat, strValue) Then ExportFileFormat = strValue

            ExportFile = ""
            If pParamsDict.TryGetValue(ParaPDF, strValue) Then ExportFile = strValue
            If pParamsDict.TryGetValue(ParaExportFile, strValue) Then ExportFile = strValue

            FirmenNr = 0
            ' A missing or non-numeric value leaves 0, which GetDefaultReportFile treats as having
            ' no company.
            If pParamsDict.TryGetValue(ParaFirmenNr, strValue) AndAlso Integer.TryParse(strValue, nValue) Then FirmenNr = nValue

            _ReportFileRequired = True
            If pParamsDict.TryGetValue(ParaReportFileRequired, strValue) AndAlso strValue.Equals(BoolCollection.BoolFalse, StringComparison.InvariantCultureIgnoreCase) Then
                _ReportFileRequired = False
            End If

            ReportFile = ""
            If pParamsDict.TryGetValue(ParaReportFile, strValue) Then ReportFile = strValue
            ' The case-sensitive <> works here because Modus was mapped to the exact code spelling
            ' above. The fallback may open a selection dialog when the formula section holds
            ' several entries.
            If String.IsNullOrEmpty(ReportFile) And
               Modus <> ModusCollection.ModusUpdateFormula And
               Modus <> ModusCollection.ModusGetFormulaEntries Then
                ReportFile = GetDefaultReportFile()
            End If

            WinTitle = ""
            If pParamsDict.TryGetValue(ParaWinTitle, strValue) Then WinTitle = strValue

            XML = ""
            If pParamsDict.TryGetValue(ParaXML, strValue) Then XML = strValue

            XMLOut = ""
            If pParamsDict.TryGetValue(ParaXMLOut, strValue) Then XMLOut = strValue

            ' Runs last, after all the other properties are set, so the subclass's GetDefaultXML
            ' sees their values.
            If String.Equals(XML, ParaValDefaultXML, StringComparison.InvariantCultureIgnoreCase) Then XML = GetDefaultXML()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Seeds the formula section with the subclass defaults. It first clears the read-only
    ''' attribute and then checks it again, throwing with the file path when the flag is still set
    ''' so the caller's message box tells the user which file to unlock.
    ''' </summary>
    Protected Sub UpdateFormulaDefaultEntries()
        If Not File.Exists(FormulaFilePath) Then Throw New FileNotFoundException("Formular-Datei nicht gefunden!", FormulaFilePath)

        '  Lese-Schutz entfernen
        FileHelper.SetFileAttributeReadOnly(FormulaFilePath, False)

        '  Prüfen, ob eine Schreibsperre auf der Datei vorliegt
        Dim fa As FileAttributes = (File.GetAttributes(FormulaFilePath) And FileAttributes.ReadOnly)
        If fa <> 0 Then Throw New InvalidOperationException("Die Formular-Datei konnte nicht aktualisiert werden!" & vbCrLf &
                                                       "Bitte entfernen Sie den Schreibschutz auf der folgenden Datei:" & vbCrLf & vbCrLf &
                                                       FormulaFilePath)

        Dim lstDefaults = FormulaDefaultEntries
        If Not IsNothing(lstDefaults) Then
            ' Only keys that are missing or empty are written, so an existing entry is never
            ' overwritten, whatever its value. For example, OrderId 3 with name "Plan", path
            ' "C:\p.lst" and IsDefault True writes key "3" = "Plan,C:\p.lst,-1". GetFormulaEntries
            ' reads only keys 1 to 50, so defaults need OrderIds in that range to be listed.
            For Each objEntry In lstDefaults
                Dim strValue = IniFileHelper.ReadFromIni(FormulaSection, objEntry.OrderId.ToString, "", FormulaFilePath)
                If String.IsNullOrEmpty(strValue) Then
                    IniFileHelper.WriteToIni(FormulaSection, objEntry.OrderId.ToString, objEntry.ReportName & "," &
                                                                                        objEntry.ReportFilePath & "," &
                                                                                        If(objEntry.IsDefault, "-1", "0"), FormulaFilePath)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the first problem found as a message ending in a line break, or an empty string when
    ''' all checks pass. The checks run in a fixed order and each one assumes the earlier ones
    ''' passed; for example, support is tested only for a mode known to ModusCollection.
    ''' </summary>
    Public Overridable Function ValidateParams() As String
        Dim strReturn As String = ""

        Try
            If String.IsNullOrEmpty(Modul) Then
                strReturn = "Parameter 'Modul' fehlt." & vbCrLf
            ElseIf String.IsNullOrEmpty(Modus) Then
                strReturn = "Parameter 'Modus' fehlt." & vbCrLf
            ElseIf Not GetModusCollectionList.Exists(Function(s) UCase(s) = UCase(Modus)) Then
                strReturn = "Ungüliger Wert für Parameter 'Modus': " & Modus & vbCrLf
            ElseIf Not GetIsModusSupported(Modus) Then
                strReturn = "Der Modus """ & Modus & """ wird von diesem Bericht (Modul: " & Modul & ") nicht unterstützt." & vbCrLf
            ElseIf FirmenNrRequired AndAlso FirmenNr <= 0 Then
                strReturn = "Parameter 'FirmenNr' fehlt." & vbCrLf
            Else
                If ReportFileRequired Then
                    If GetReportFiles.Length <= 0 Then
                        strReturn = "Parameter 'ReportFile' fehlt." & vbCrLf
                        Exit Try
                    End If
                    Dim strNotFound = ""
                    ' Every listed file is checked, so the message names all missing files at
                    ' once, one per line.
                    For Each strReportFile In GetReportFiles()
                        If Not File.Exists(strReportFile) Then strNotFound &= strReportFile & vbCrLf
                    Next
                    If Not String.IsNullOrEmpty(strNotFound) Then
                        strReturn = "Report-Datei nicht gefunden:" & vbCrLf & strNotFound
                        Exit Try
                    End If
                End If
                If ExportFileRequired AndAlso String.IsNullOrEmpty(ExportFile) Then
                    strReturn = "Parameter 'ExportFile' fehlt." & vbCrLf
                    Exit Try
                End If
                If XMLRequired Then
                    If String.IsNullOrEmpty(XML) Then
                        strReturn = "Parameter 'XML' fehlt." & vbCrLf
                        Exit Try
                    ElseIf Not File.Exists(XML) Then
                        strReturn = "Parameter 'XML':  XML-Datei nicht gefunden: " & XML & vbCrLf
                        Exit Try
                    End If
                End If
                ' This is the last check, so no Exit Try follows it.
                If XMLOutRequired AndAlso String.IsNullOrEmpty(XMLOut) Then
                    strReturn = "Parameter 'XMLOut' fehlt." & vbCrLf
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return strReturn
    End Function

#End Region 'Public Methods

#Region "Protected Methods"

    ''' <summary>
    ''' Called by Init when the XML parameter is "DefaultXML"; its result replaces XML.
    ''' </summary>
    Public MustOverride Function GetDefaultXML() As String

    ''' <summary>
    ''' Does the work for every mode other than U and G. Action returns its result unchanged, and
    ''' any exception it throws is shown and turned into Error.
    ''' </summary>
    Protected MustOverride Function Print() As EnumActionResult

#End Region 'Protected Methods

End Class
End Namespace
