Imports Common.VB.Data.Entities
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Common.VB.Data.Entities
Public Class XWinArchivDMSGlobalEinstellungen
    Inherits EinstellungenBase

#Region "Einstellungsvariablen"
    Public Const BilderInDBSpeichernPropertyName As String = "BilderInDBSpeichern"
    Public Const CodexBildAnzeigePropertyName As String = "CodexBildAnzeige"
    Public Const CodexPdfAnzeigePropertyName As String = "CodexPdfAnzeige"
    Public Const DefaultDokumentenAnsichtEnumPropertyName As String = "DefaultDokumentenAnsichtEnum"
    Public Const DefaultDokumentenAnsichtPropertyName As String = "DefaultDokumentenAnsicht"
    Public Const DokuInDBSpeichernPropertyName As String = "DokuInDBSpeichern"
    Public Const DokumenteLoeschenErlaubenPropertyName As String = "DokumenteLoeschenErlauben"
    Public Const DokumentenAnsichtenPropertyName As String = "DokumentenAnsichten"
    Public Const DokumentenAnsichtZuKategorienSpeichernPropertyName As String = "DokumentenAnsichtZuKategorienSpeichern"
    Public Const DokumentHinzufuegeAktionEnumPropertyName As String = "DokumentHinzufuegeAktionEnum"
    Public Const DokumentHinzufuegeAktionPropertyName As String = "DokumentHinzufuegeAktion"
    Public Const GeraeteAnzeigenPropertyName As String = "GeraeteAnzeigen"
    Public Const HtmlRenderingEnumPropertyName As String = "HtmlRenderingEnum"
    Public Const HtmlRenderingPropertyName As String = "HtmlRendering"
    Public Const KategorieBearbeitungAnzeigenPropertyName As String = "KategorieBearbeitungAnzeigen"
    Public Const MailsAlsPDFAnzeigenPropertyName As String = "MailsAlsPDFAnzeigen"
    Public Const MerklistenSchliessAktionEnumPropertyName As String = "MerklistenSchliessAktionEnum"
    Public Const MerklistenSchliessAktionPropertyName As String = "MerklistenSchliessAktion"
    Public Const OCRTextErkennungPropertyName As String = "OCRTextErkennung"
    Public Const OCRToolAutoStartPropertyName As String = "OCRToolAutoStart"
    Public Const OrdnerBearbeitungErlaubenPropertyName As String = "OrdnerBearbeitungErlauben"
    Public Const PdfRenderingEnumPropertyName As String = "PdfRenderingEnum"
    Public Const PdfRenderingPropertyName As String = "PdfRendering"
    Public Const VorlagenAnzeigenPropertyName As String = "VorlagenAnzeigen"
    Public Const CodexAppProAlleMitarbeiterAuswaehlenPropertyName As String = "CodexAppProAlleMitarbeiterAuswaehlen"

    Private _BilderInDBSpeichern As Boolean = False
    Private _CodexBildAnzeige As Boolean = True
    Private _CodexPdfAnzeige As Boolean = True
    Private _DefaultDokumentenAnsichtEnum As EnumDokumentenAnsicht = EnumDokumentenAnsicht.TileView
    Private _DokuInDBSpeichern As Boolean = False
    Private _DokumenteLoeschenErlauben As Boolean = False
    Private _DokumentenAnsichten As New Dictionary(Of String, String)
    Private _DokumentenAnsichtZuKategorienSpeichern As Boolean = False
    Private _DokumentHinzufuegeAktionEnum As EnumDokumentHinzufuegeAktion = EnumDokumentHinzufuegeAktion.NachfragenObLoeschen
    Private _GeraeteAnzeigen As Boolean = False
    Private _HtmlRenderingEnum As EnumHtmlRendering = EnumHtmlRendering.WebKit
    Private _KategorieBearbeitungAnzeigen As Boolean = True
    Private _MailsAlsPDFAnzeigen As Boolean = True
    Private _MerklistenSchliessAktionEnum As EnumMerklistenSchliessAktion = EnumMerklistenSchliessAktion.NachfragenObLeeren
    Private _OCRTextErkennung As Boolean = True
    Private _OCRToolAutoStart As Boolean = False
    Private _OrdnerBearbeitungErlauben As Boolean = True
    Private _PdfRenderingEnum As EnumPdfRendering = EnumPdfRendering.Pdfium
    Private _VorlagenAnzeigen As Boolean = False
    Private _CodexAppProAlleMitarbeiterAuswaehlen As Boolean = False
#End Region 'Einstellungsvariablen

#Region "Eigenschaften"
#Region "Allgemein"
    Public Property BilderInDBSpeichern As Boolean
        Get
            Return _BilderInDBSpeichern
        End Get
        Set(value As Boolean)
            If value <> _BilderInDBSpeichern Then
                _BilderInDBSpeichern = value
                OnPropertyChanged(BilderInDBSpeichernPropertyName)
            End If
        End Set
    End Property

    Public Property CodexBildAnzeige As Boolean
        Get
            Return _CodexBildAnzeige
        End Get
        Set(value As Boolean)
            If value <> _CodexBildAnzeige Then
                _CodexBildAnzeige = value
                OnPropertyChanged(CodexBildAnzeigePropertyName)
            End If
        End Set
    End Property

    Public Property CodexPdfAnzeige As Boolean
        Get
            Return _CodexPdfAnzeige
        End Get
        Set(value As Boolean)
            If value <> _CodexPdfAnzeige Then
                _CodexPdfAnzeige = value
                OnPropertyChanged(CodexPdfAnzeigePropertyName)
            End If
        End Set
    End Property

    Public Property DefaultDokumentenAnsicht As String
        Get
            Return _DefaultDokumentenAnsichtEnum.ToString()
        End Get
        Set(value As String)
            Dim tmpValue = If(value, "")

            If Not String.Equals(tmpValue, _DefaultDokumentenAnsichtEnum.ToString()) Then
                [Enum].TryParse(Of EnumDokumentenAnsicht)(tmpValue, _DefaultDokumentenAnsichtEnum)
                OnPropertyChanged(DefaultDokumentenAnsichtPropertyName)
                OnPropertyChanged(DefaultDokumentenAnsichtEnumPropertyName)
            End If
        End Set
    End Property

    Public Property DefaultDokumentenAnsichtEnum As EnumDokumentenAnsicht
        Get
            Return _DefaultDokumentenAnsichtEnum
        End Get
        Set(value As EnumDokumentenAnsicht)
            If value <> _DefaultDokumentenAnsichtEnum Then
                _DefaultDokumentenAnsichtEnum = value
                OnPropertyChanged(DefaultDokumentenAnsichtEnumPropertyName)
                OnPropertyChanged(DefaultDokumentenAnsichtPropertyName)
            End If
        End Set
    End Property

    Public Property DokuInDBSpeichern As Boolean
        Get
            Return _DokuInDBSpeichern
        End Get
        Set(value As Boolean)
            If value <> _DokuInDBSpeichern Then
                _DokuInDBSpeichern = value
                OnPropertyChanged(DokuInDBSpeichernPropertyName)
            End If
        End Set
    End Property

    Public Property DokumenteLoeschenErlauben As Boolean
        Get
            Return _DokumenteLoeschenErlauben
        End Get
        Set(value As Boolean)
            If value <> _DokumenteLoeschenErlauben Then
                _DokumenteLoeschenErlauben = value
                OnPropertyChanged(DokumenteLoeschenErlaubenPropertyName)
            End If
        End Set
    End Property

    Public ReadOnly Property DokumentenAnsichten As Dictionary(Of String, String)
        Get
            Return _DokumentenAnsichten
        End Get
    End Property

    Public Property DokumentenAnsichtZuKategorienSpeichern As Boolean
        Get
            Return _DokumentenAnsichtZuKategorienSpeichern
        End Get
        Set(value As Boolean)
            If value <> _DokumentenAnsichtZuKategorienSpeichern Then
                _DokumentenAnsichtZuKategorienSpeichern = value
                OnPropertyChanged(DokumentenAnsichtZuKategorienSpeichernPropertyName)
            End If
        End Set
    End Property

    Public Property DokumentHinzufuegeAktion As String
        Get
            Return _DokumentHinzufuegeAktionEnum.ToString()
        End Get
        Set(value As String)
            Dim tmpValue = If(value, "")

            If Not String.Equals(tmpValue, _DokumentHinzufuegeAktionEnum.ToString()) Then
                [Enum].TryParse(Of EnumDokumentHinzufuegeAktion)(tmpValue, _DokumentHinzufuegeAktionEnum)
                OnPropertyChanged(DokumentHinzufuegeAktionPropertyName)
                OnPropertyChanged(DokumentHinzufuegeAktionEnumPropertyName)
            End If
        End Set
    End Property

    Public Property DokumentHinzufuegeAktionEnum As EnumDokumentHinzufuegeAktion
        Get
            Return _DokumentHinzufuegeAktionEnum
        End Get
        Set(value As EnumDokumentHinzufuegeAktion)
            If value <> _DokumentHinzufuegeAktionEnum Then
                _DokumentHinzufuegeAktionEnum = value
                OnPropertyChanged(DokumentHinzufuegeAktionEnumPropertyName)
                OnPropertyChanged(DokumentHinzufuegeAktionPropertyName)
            End If
        End Set
    End Property

    Public Property GeraeteAnzeigen As Boolean
        Get
            Return _GeraeteAnzeigen
        End Get
        Set(value As Boolean)
            If value <> _GeraeteAnzeigen Then
                _GeraeteAnzeigen = value
                OnPropertyChanged(GeraeteAnzeigenPropertyName)
            End If
        End Set
    End Property

    Public Property HtmlRendering As String
        Get
            Return _HtmlRenderingEnum.ToString()
        End Get
        Set(value As String)
            Dim tmpValue = If(value, "")

            If Not String.Equals(tmpValue, _HtmlRenderingEnum.ToString()) Then
                [Enum].TryParse(Of EnumHtmlRendering)(tmpValue, _HtmlRenderingEnum)
                OnPropertyChanged(HtmlRenderingPropertyName)
                OnPropertyChanged(HtmlRenderingEnumPropertyName)
            End If
        End Set
    End Property

    Public Property HtmlRenderingEnum As EnumHtmlRendering
        Get
            Return _HtmlRenderingEnum
        End Get
        Set(value As EnumHtmlRendering)
            If value <> _HtmlRenderingEnum Then
                _HtmlRenderingEnum = value
                OnPropertyChanged(HtmlRenderingEnumPropertyName)
                OnPropertyChanged(HtmlRenderingPropertyName)
            End If
        End Set
    End Property

    Public Property KategorieBearbeitungAnzeigen As Boolean
        Get
            Return _KategorieBearbeitungAnzeigen
        End Get
        Set(value As Boolean)
            If value <> _KategorieBearbeitungAnzeigen Then
                _KategorieBearbeitungAnzeigen = value
                OnPropertyChanged(KategorieBearbeitungAnzeigenPropertyName)
            End If
        End Set
    End Property

    Public Property MailsAlsPDFAnzeigen As Boolean
        Get
            Return _MailsAlsPDFAnzeigen
        End Get
        Set(value As Boolean)
            If value <> _MailsAlsPDFAnzeigen Then
                _MailsAlsPDFAnzeigen = value
                OnPropertyChanged(MailsAlsPDFAnzeigenPropertyName)
            End If
        End Set
    End Property

    Public Property MerklistenSchliessAktion As String
        Get
            Return _MerklistenSchliessAktionEnum.ToString()
        End Get
        Set(value As String)
            Dim tmpValue = If(value, "")

            If Not String.Equals(tmpValue, _MerklistenSchliessAktionEnum.ToString()) Then
                [Enum].TryParse(Of EnumMerklistenSchliessAktion)(tmpValue, _MerklistenSchliessAktionEnum)
                OnPropertyChanged(MerklistenSchliessAktionPropertyName)
                OnPropertyChanged(MerklistenSchliessAktionEnumPropertyName)
            End If
        End Set
    End Property

    Public Property MerklistenSchliessAktionEnum As EnumMerklistenSchliessAktion
        Get
            Return _MerklistenSchliessAktionEnum
        End Get
        Set(value As EnumMerklistenSchliessAktion)
            If value <> _MerklistenSchliessAktionEnum Then
                _MerklistenSchliessAktionEnum = value
                OnPropertyChanged(MerklistenSchliessAktionEnumPropertyName)
                OnPropertyChanged(MerklistenSchliessAktionPropertyName)
            End If
        End Set
    End Property

    Public Property OCRTextErkennung As Boolean
        Get
            Return _OCRTextErkennung
        End Get
        Set(value As Boolean)
            If value <> _OCRTextErkennung Then
                _OCRTextErkennung = value
                OnPropertyChanged(OCRTextErkennungPropertyName)
            End If
        End Set
    End Property

    Public Property OCRToolAutoStart As Boolean
        Get
            Return _OCRToolAutoStart
        End Get
        Set(value As Boolean)
            If value <> _OCRToolAutoStart Then
                _OCRToolAutoStart = value
                OnPropertyChanged(OCRToolAutoStartPropertyName)
            End If
        End Set
    End Property

    Public Property OrdnerBearbeitungErlauben As Boolean
        Get
            Return _OrdnerBearbeitungErlauben
        End Get
        Set(value As Boolean)
            If value <> _OrdnerBearbeitungErlauben Then
                _OrdnerBearbeitungErlauben = value
                OnPropertyChanged(OrdnerBearbeitungErlaubenPropertyName)
            End If
        End Set
    End Property

    Public Property PdfRendering As String
        Get
            Return _PdfRenderingEnum.ToString()
        End Get
        Set(value As String)
            Dim tmpValue = If(value, "")

            If Not String.Equals(tmpValue, _PdfRenderingEnum.ToString()) Then
                [Enum].TryParse(Of EnumPdfRendering)(tmpValue, _PdfRenderingEnum)
                OnPropertyChanged(PdfRenderingPropertyName)
                OnPropertyChanged(PdfRenderingEnumPropertyName)
            End If
        End Set
    End Property

    Public Property PdfRenderingEnum As EnumPdfRendering
        Get
            Return _PdfRenderingEnum
        End Get
        Set(value As EnumPdfRendering)
            If value <> _PdfRenderingEnum Then
                _PdfRenderingEnum = value
                OnPropertyChanged(PdfRenderingEnumPropertyName)
                OnPropertyChanged(PdfRenderingPropertyName)
            End If
        End Set
    End Property

    Public Property VorlagenAnzeigen As Boolean
        Get
            Return _VorlagenAnzeigen
        End Get
        Set(value As Boolean)
            If value <> _VorlagenAnzeigen Then
                _VorlagenAnzeigen = value
                OnPropertyChanged(VorlagenAnzeigenPropertyName)
            End If
        End Set
    End Property

    Public Property CodexAppProAlleMitarbeiterAuswaehlen As Boolean
        Get
            Return _CodexAppProAlleMitarbeiterAuswaehlen
        End Get
        Set(value As Boolean)
            If value <> _CodexAppProAlleMitarbeiterAuswaehlen Then
                _CodexAppProAlleMitarbeiterAuswaehlen = value
                OnPropertyChanged(CodexAppProAlleMitarbeiterAuswaehlenPropertyName)
            End If
        End Set
    End Property
#End Region 'Allgemein
#End Region 'Eigenschaften

#Region "Globale Einstellungen (Fenster von WinArchivDMSSettings)"
    Private _Default_DB_Name As String = ""
    Public Property Default_DB_Name As String
        Get
            Return _Default_DB_Name
        End Get
        Set(value As String)
            If Not String.Equals(value, _Default_DB_Name) Then
                _Default_DB_Name = value
                OnPropertyChanged(NameOf(Default_DB_Name))
            End If
        End Set
    End Property

    Private _Default_Mandant As String = ""
    Public Property Default_Mandant As String
        Get
            Return _Default_Mandant
        End Get
        Set(value As String)
            If Not String.Equals(value, _Default_Mandant) Then
                _Default_Mandant = value
                OnPropertyChanged(NameOf(Default_Mandant))
            End If
        End Set
    End Property

    Private _Tesseract_Dir As String = ""
    Public Property Tesseract_Dir As String
        Get
            Return _Tesseract_Dir
        End Get
        Set(value As String)
            If Not String.Equals(value, _Tesseract_Dir) Then
                _Tesseract_Dir = value
                OnPropertyChanged(NameOf(Tesseract_Dir))
            End If
        End Set
    End Property

    Private _Default_Ansichten_global As Boolean = False
    Public Property Default_Ansichten_global As Boolean
        Get
            Return _Default_Ansichten_global
        End Get
        Set(value As Boolean)
            If value <> _Default_Ansichten_global Then
                _Default_Ansichten_global = value
                OnPropertyChanged(NameOf(Default_Ansichten_global))
            End If
        End Set
    End Property

    Private _Default_Einstellungen_Ansichten_global As Boolean = False
    Public Property Default_Einstellungen_Ansichten_global As Boolean
        Get
            Return _Default_Einstellungen_Ansichten_global
        End Get
        Set(value As Boolean)
            If value <> _Default_Einstellungen_Ansichten_global Then
                _Default_Einstellungen_Ansichten_global = value
                OnPropertyChanged(NameOf(Default_Einstellungen_Ansichten_global))
            End If
        End Set
    End Property

    Private _Default_Verknuepfte_Formulare_global As Boolean = False
    Public Property Default_Verknuepfte_Formulare_global As Boolean
        Get
            Return _Default_Verknuepfte_Formulare_global
        End Get
        Set(value As Boolean)
            If value <> _Default_Verknuepfte_Formulare_global Then
                _Default_Verknuepfte_Formulare_global = value
                OnPropertyChanged(NameOf(Default_Verknuepfte_Formulare_global))
            End If
        End Set
    End Property
#End Region

#Region "Enums"
    Public Enum EnumDokumentHinzufuegeAktion As Integer
        <Description("jedes Mal nachfragen, ob das ursprüngliche Dokument gelöscht werden soll")>
        NachfragenObLoeschen = 0
        <Description("das ursprüngliche Dokument direkt ohne Nachfrage löschen")>
        Loeschen = 1
        <Description("das ursprüngliche Dokument nie löschen")>
        NichtLoeschen = 2
    End Enum

    Public Enum EnumDokumentenAnsicht As Integer
        <Description("Tabellen-Ansicht")>
        GridView = 0
        <Description("Kachel-Ansicht")>
        TileView = 1
    End Enum

    Public Enum EnumHtmlRendering As Integer
        <Description("IE - Internet Explorer HTML Rendering")>
        IE = 0
        <Description("WebKit - Safari HTML Rendering (Standard)")>
        WebKit = 1
        <Description("Blink - Chromium HTML Rendering")>
        Blink = 2
    End Enum

    Public Enum EnumMerklistenSchliessAktion As Integer
        <Description("jedes Mal nachfragen, ob die Merkliste geleert werden soll")>
        NachfragenObLeeren = 0
        <Description("die Merkliste direkt ohne Nachfrage leeren")>
        Leeren = 1
        <Description("die Merkliste nie leeren")>
        NichtLeeren = 2
    End Enum

    Public Enum EnumPdfRendering As Integer
        <Description("PDFium - Google Chrome PDF Rendering (Standard)")>
        Pdfium = 0
        <Description("SfPdf - Syncfusion PDF Rendering")>
        SfPdf = 1
    End Enum
#End Region 'Enums
End Class
End Namespace
