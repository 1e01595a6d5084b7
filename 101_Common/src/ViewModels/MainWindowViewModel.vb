' Holds the state of the main settings window for data binding: the global settings entity being
' edited, the names of its properties changed since it was assigned, a visibility switch, and
' lookup dictionaries that pair each member of an option enum with its display text for selection
' lists. The lookups are built on first read and then reused. OcrAktivierungEnum folds the
' entity's two OCR booleans into one three-way choice. Assigning Einstellungen subscribes to the
' entity's PropertyChanged and resets the change list.
Imports Common.VB.ExtensionMethods

Namespace ViewModels
Public Class MainWindowViewModel
    Inherits Common.VB.Classes.PropertyChangedBase

#Region " Bindable Properties "

    Public Const AlleEinstellungenSichtbarPropertyName As String = "AlleEinstellungenSichtbar"
    Private _AlleEinstellungenSichtbar As Boolean = False
    ''' <summary>
    ''' The setter raises PropertyChanged only on a real change, so assigning the current value
    ''' causes no UI update.
    ''' </summary>
    Public Property AlleEinstellungenSichtbar As Boolean
        Get
            Return _AlleEinstellungenSichtbar
        End Get
        Set(value As Boolean)
            If value <> _AlleEinstellungenSichtbar Then
                _AlleEinstellungenSichtbar = value
                OnPropertyChanged(AlleEinstellungenSichtbarPropertyName)
            End If
        End Set
    End Property

    Private _DokumentenAnsichten As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentenAnsicht, String)
    Public ReadOnly Property DokumentenAnsichten As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentenAnsicht, String)
        Get
            If IsNothing(_DokumentenAnsichten) Then
                _DokumentenAnsichten = New Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentenAnsicht, String)
                ' Filled once, on first read, with one entry per enum member in the order
                ' Enum.GetValues returns; later reads return the same instance. Two members
                ' sharing one numeric value would make Add throw on the duplicate key.
                CType([Enum].GetValues(GetType(Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentenAnsicht)), Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentenAnsicht()) _
                    .ToList().ForEach(Sub(enu)
                                          ' The key is the enum member itself and the value its
                                          ' GetEnumDescription text, so a list can show the text
                                          ' while selecting by enum value.
                                          _DokumentenAnsichten.Add(enu, enu.GetEnumDescription)
                                      End Sub)
            End If
            Return _DokumentenAnsichten
        End Get
    End Property

    Private _DokumentHinzufuegeAktionen As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion, String)
    Public ReadOnly Property DokumentHinzufuegeAktionen As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion, String)
        Get
            If IsNothing(_DokumentHinzufuegeAktionen) Then
                _DokumentHinzufuegeAktionen = New Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion, String)
                CType([Enum].GetValues(GetType(Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion)), Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion()) _
                    .ToList().ForEach(Sub(enu)
                                          _DokumentHinzufuegeAktionen.Add(enu, enu.GetEnumDescription)
                                      End Sub)
            End If
            Return _DokumentHinzufuegeAktionen
        End Get
    End Property

    ''' <summary>
    ''' Name passed to OnPropertyChanged; kept as a constant so the raised name matches the
    ''' property.
    ''' </summary>
    Public Const EinstellungenPropertyName As String = "Einstellungen"
    Private _Einstellungen As Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen
    Public Property Einstellungen As Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen
        Get
            Return _Einstellungen
        End Get
        Set(value As Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen)
            ' The handler is detached from the previous entity so that its later edits no longer
            ' count as changes.
            If Not IsNothing(_Einstellungen) Then
                RemoveHandler _Einstellungen.PropertyChanged, AddressOf Evt_Einstellungen_PropertyChanged
            End If
            _Einstellungen = value
            ' Removing before adding keeps a single subscription even when the same entity is
            ' assigned again; value must not be Nothing, since both statements dereference it.
            RemoveHandler _Einstellungen.PropertyChanged, AddressOf Evt_Einstellungen_PropertyChanged
            AddHandler _Einstellungen.PropertyChanged, AddressOf Evt_Einstellungen_PropertyChanged

            ' Change tracking restarts for the new entity, so names recorded for the previous one
            ' are dropped.
            _GeaenderteEinstellungen.Clear()
            OnPropertyChanged(EinstellungenPropertyName)
        End Set
    End Property

    Private _GeaenderteEinstellungen As New List(Of String)
    ''' <summary>
    ''' The list itself is returned, not a copy, so callers see and can alter the live list.
    ''' </summary>
    Public ReadOnly Property GeaenderteEinstellungen As List(Of String)
        Get
            Return _GeaenderteEinstellungen
        End Get
    End Property

    Private _HtmlRenderings As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering, String)
    ''' <summary>
    ''' As with the other lookups, a member added to the enum appears here without further code,
    ''' since the entries come from Enum.GetValues.
    ''' </summary>
    Public ReadOnly Property HtmlRenderings As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering, String)
        Get
            If IsNothing(_HtmlRenderings) Then
                _HtmlRenderings = New Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering, String)
                CType([Enum].GetValues(GetType(Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering)), Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumHtmlRendering()) _
                    .ToList().ForEach(Sub(enu)
                                          _HtmlRenderings.Add(enu, enu.GetEnumDescription)
                                      End Sub)
            End If
            Return _HtmlRenderings
        End Get
    End Property

    Private _MerklistenSchliessAktionen As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion, String)
    Public ReadOnly Property MerklistenSchliessAktionen As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion, String)
        Get
            If IsNothing(_MerklistenSchliessAktionen) Then
                _MerklistenSchliessAktionen = New Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion, String)
                CType([Enum].GetValues(GetType(Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion)), Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion()) _
                    .ToList().ForEach(Sub(enu)
                                          _MerklistenSchliessAktionen.Add(enu, enu.GetEnumDescription)
                                      End Sub)
            End If
            Return _MerklistenSchliessAktionen
        End Get
    End Property

    Private _OcrAktivierungen As Dictionary(Of EnumOcrAktivierung, String)
    ''' <summary>
    ''' Maps the three OCR modes declared in this class to their display texts, the choices
    ''' OcrAktivierungEnum accepts.
    ''' </summary>
    Public ReadOnly Property OcrAktivierungen As Dictionary(Of EnumOcrAktivierung, String)
        Get
            If IsNothing(_OcrAktivierungen) Then
                _OcrAktivierungen = New Dictionary(Of EnumOcrAktivierung, String)
                CType([Enum].GetValues(GetType(EnumOcrAktivierung)), EnumOcrAktivierung()) _
                    .ToList().ForEach(Sub(enu)
                                          _OcrAktivierungen.Add(enu, enu.GetEnumDescription)
                                      End Sub)
            End If
            Return _OcrAktivierungen
        End Get
    End Property

    Public Const OcrAktivierungEnumPropertyName As String = "OcrAktivierungEnum"
    ''' <summary>
    ''' Has no field of its own and is derived from two entity flags: OCRTextErkennung True gives
    ''' Ein even when OCRToolAutoStart is also True; OCRToolAutoStart True alone gives
    ''' OcrToolAutoStart; both False give Aus. Einstellungen must be assigned first.
    ''' </summary>
    Public Property OcrAktivierungEnum As EnumOcrAktivierung
        Get
            If Einstellungen.OCRTextErkennung Then
                Return EnumOcrAktivierung.Ein
            ElseIf Einstellungen.OCRToolAutoStart Then
                Return EnumOcrAktivierung.OcrToolAutoStart
            Else
                Return EnumOcrAktivierung.Aus
            End If
        End Get
        Set(value As EnumOcrAktivierung)
            ' Each case writes both flags so that at most one is True afterwards; Aus and any
            ' other value clear both. The writes go through the entity, so any PropertyChanged it
            ' raises for them records the flag names in GeaenderteEinstellungen.
            Select Case value
                Case EnumOcrAktivierung.Ein
                    Einstellungen.OCRTextErkennung = True
                    Einstellungen.OCRToolAutoStart = False
                Case EnumOcrAktivierung.OcrToolAutoStart
                    Einstellungen.OCRTextErkennung = False
                    Einstellungen.OCRToolAutoStart = True
                Case Else
                    Einstellungen.OCRTextErkennung = False
                    Einstellungen.OCRToolAutoStart = False
            End Select
        End Set
    End Property
    Private Sub Evt_Einstellungen_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' Records each changed property name once, in the order of first change; repeated edits of
        ' one property add nothing.
        If Not GeaenderteEinstellungen.Contains(e.PropertyName) Then
            GeaenderteEinstellungen.Add(e.PropertyName)
        End If
    End Sub

    Private _PdfRenderings As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumPdfRendering, String)
    Public ReadOnly Property PdfRenderings As Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumPdfRendering, String)
        Get
            If IsNothing(_PdfRenderings) Then
                _PdfRenderings = New Dictionary(Of Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumPdfRendering, String)
                CType([Enum].GetValues(GetType(Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumPdfRendering)), Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumPdfRendering()) _
                    .ToList().ForEach(Sub(enu)
                                          _PdfRenderings.Add(enu, enu.GetEnumDescription)
                                      End Sub)
            End If
            Return _PdfRenderings
        End Get
    End Property

#End Region

#Region " Enums "

    ''' <summary>
    ''' The three OCR modes that OcrAktivierungEnum maps onto the entity's two booleans; Aus also
    ''' matches the setter's Case Else, which clears both flags.
    ''' </summary>
    Public Enum EnumOcrAktivierung
        <System.ComponentModel.Description("Ein")>
        Ein
        <System.ComponentModel.Description("Aus")>
        Aus
        <System.ComponentModel.Description("Im Hintergrund, mit Hilfe eines OCR-Tools im Infobereich der Taskleiste")>
        OcrToolAutoStart
    End Enum

#End Region

End Class
End Namespace
