' Loads project positions from a database table and models a project record whose setters
' normalise text as it arrives. ProjektPositionRepository builds a parameterised select through
' the DataAccess passed to its constructor, turns each result row into a Position, and reports
' failures through a ByRef message instead of throwing. Projekt keeps address, note and phone text
' split on "»" markers with unified line breaks. It derives offer and invoice totals that fall
' back to component sums when no flat price is set. It also maps the Status text to an
' EnumProjektStatus on demand, and that cached value is reset whenever Status is assigned.
Imports Common.VB.Classes


Namespace SuchMasken.Classes
Public Class ProjektPositionRepository

    Private _DA As DataAccess
    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public Shared ReadOnly Property DBName As String
        Get
            Return "Projek"
        End Get
    End Property
    Public Shared ReadOnly Property TableName As String
        Get
            Return "Position2"
        End Get
    End Property

    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub

    Public Function GetListByPrjNrVariante(pstrPrjNr As String, pintVariante As Integer,
                                           ByRef prefstrErrMsg As String) As List(Of Position)
        ' Cleared first, so a non-empty message after the call can only come from the Catch branch
        ' of this call.
        prefstrErrMsg = ""
        Try

            Dim lstrSQL As String

            lstrSQL = "select PrjNr, LfdNr, Bezeichnung, Nr, PosNr, SollMenge, Mengeneinheit, EHPreis, Festpreis"
            lstrSQL = lstrSQL & " from " & DA.GetTableName(DBName, TableName)
            lstrSQL = lstrSQL & " where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or [PrjNr] is null)", ")")
            lstrSQL = lstrSQL & " and ([Variante] = @Variante" & If(pintVariante = 0, " or [Variante] is null)", ")")
            lstrSQL = lstrSQL & " order by LfdNr"

            Dim ldicParams As New Dictionary(Of String, Object)
            ' Both parameters are bound in every case; the null alternatives only widen the match,
            ' and the equality test still uses the bound value.
            ldicParams.Add("PrjNr", pstrPrjNr)
            ldicParams.Add("Variante", pintVariante)
            Dim lDS As DataSet = DA.DBSelectDS(DBName, lstrSQL, ldicParams)

            Dim larrPos As New List(Of Position)
            ' Only the first table of the returned DataSet is read. Column names differ from
            ' property names here: PrjNr fills PrjRepNr, Nr fills LeistNr and SollMenge fills
            ' Menge.
            For Each ldtRow As DataRow In lDS.Tables(0).Rows
                larrPos.Add(New Position With {
                    .PrjRepNr = DataAccess.CStr(ldtRow("PrjNr")),
                    .LfdNr = DataAccess.CInt(ldtRow("LfdNr")),
                    .Bezeichnung = DataAccess.CStr(ldtRow("Bezeichnung")),
                    .LeistNr = DataAccess.CStr(ldtRow("Nr")),
                    .PosNr = DataAccess.CStr(ldtRow("PosNr")),
                    .Menge = DataAccess.CDbl(ldtRow("SollMenge")),
                    .Mengeneinheit = DataAccess.CStr(ldtRow("Mengeneinheit")),
                    .EHPreis = DataAccess.CDbl(ldtRow("EHPreis")),
                    .Festpreis = DataAccess.CDbl(ldtRow("Festpreis"))
                })
            Next

            Return larrPos

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of Position)
        End Try

    End Function

End Class


Public Class Projekt

    Public Property AktVariante As Integer
    Private _AngebotAdresse As String = ""
    Public Property AngebotAdresse As String
        Get
            Return _AngebotAdresse
        End Get
        Set(value As String)
            Dim lstrValue As String = If(value, "")
            ' A Nothing value becomes "", every line break becomes a single CR, and leading or
            ' trailing CRs are trimmed. CrLf is replaced before Lf so that a CrLf pair does not
            ' turn into two CRs. For example, vbLf & "A" & vbCrLf & "B" & vbCrLf becomes "A" &
            ' vbCr & "B".
            _AngebotAdresse = lstrValue.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(ControlChars.Cr)
        End Set
    End Property
    ''' <summary>
    ''' A PauschPreis of exactly 0 means no flat price, so the planned parts are summed. For
    ''' example, costs 1000, profit 200 and Ausloese 50 give 1250, while a PauschPreis of 900 gives
    ''' 900 whatever the parts are.
    ''' </summary>
    Public ReadOnly Property Angebotssumme As Double
        Get
            If PauschPreis = 0.0 Then
                Return Soll_KostenGesamt + Soll_GewinnGesamt + Soll_Ausloese
            Else
                Return PauschPreis
            End If
        End Get
    End Property
    Private _ArchAdresse As String = ""
    Public Property ArchAdresse As String
        Get
            Return _ArchAdresse
        End Get
        Set(value As String)
            Dim lstrValue As String = If(value, "")
            ' Only the text before the first "»" is kept, with "»" excluded. For "X»Y", lintPos is
            ' 1 and Left(...,1) gives "X". BAdresse keeps the other side of the same marker.
            Dim lintPos As Integer = lstrValue.IndexOf("»")
            If lintPos >= 0 Then
                lstrValue = Left(lstrValue, lintPos)
            End If
            _ArchAdresse = lstrValue.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(ControlChars.Cr)
        End Set
    End Property
    Private _BAdresse As String = ""
    Public Property BAdresse As String
        Get
            Return _BAdresse
        End Get
        Set(value As String)
            Dim lstrValue As String = If(value, "")
            Dim lintPos As Integer = lstrValue.IndexOf("»")
            If lintPos >= 0 Then
                ' Mid is 1-based, so lintPos + 2 starts just after the "»". For "X»Y", lintPos is
                ' 1 and Mid(...,3) gives "Y".
                lstrValue = Mid(lstrValue, lintPos + 2)
            End If
            ' Same line-break normalisation and CR trimming as the other text setters.
            _BAdresse = lstrValue.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(ControlChars.Cr)
        End Set
    End Property
    Public Property Bestellzeichen As String = ""
    Public Property GutschriftNr As String = ""
    Public Property HEMail As String = ""
    Public Property HMobil As String = ""
    Public Property HMobil2 As String = ""
    Public Property HName1 As String = ""
    Public Property HName2 As String = ""
    Public Property HNr As String = ""
    Public Property HOrt As String = ""
    Public Property HPLZ As String = ""
    ''' <summary>
    ''' Write-only entry point that fills the backing fields of the read-only HTelefon1 and
    ''' HTelefon2. The text after "»" goes to HTelefon1 and the text before it goes to HTelefon2.
    ''' Without a marker, the whole value goes to HTelefon1 and HTelefon2 is cleared.
    ''' </summary>
    Public WriteOnly Property HTelefon As String
        Set(value As String)
            value = If(value, "")
            Dim lintPos As Integer = value.IndexOf("»")
            If lintPos >= 0 Then
                _HTelefon1 = Mid(value, lintPos + 2)
                _HTelefon2 = Left(value, lintPos)
            Else
                _HTelefon1 = value
                _HTelefon2 = ""
            End If
        End Set
    End Property
    Public ReadOnly Property HTelefon1 As String = ""
    Public ReadOnly Property HTelefon2 As String = ""
    Public Property Ist_Ausloese As Double
    Public Property Ist_GewinnGesamt As Double
    Public Property Ist_KostenGesamt As Double
    Private _Notizen As String = ""
    Public Property Notizen As String
        Get
            Return _Notizen
        End Get
        Set(value As String)
            Dim lstrValue As String = If(value, "")
            ' Normalised like the address fields: Nothing becomes "", line breaks become CR, and
            ' outer CRs are trimmed.
            _Notizen = lstrValue.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(ControlChars.Cr)
        End Set
    End Property
    Public Property PauschPreis As Double
    Public Property PrjBDatum As Date?
    Private _PrjBezeichnung As String = ""
    Public Property PrjBezeichnung As String
        Get
            Return _PrjBezeichnung
        End Get
        Set(value As String)
            Dim lstrValue As String = If(value, "")
            ' Same normalisation, so a single-line label never keeps a trailing CR or LF.
            _PrjBezeichnung = lstrValue.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(ControlChars.Cr)
        End Set
    End Property
    Public Property PrjBName As String = ""
    Public Property PrjEDatum As Date?
    Public Property PrjEName As String = ""
    Public Property PrjNr As String = ""
    Public Property PrjSuchbegriff As String = ""
    Private _RechnungsAdresse As String = ""
    Public Property RechnungsAdresse As String
        Get
            Return _RechnungsAdresse
        End Get
        Set(value As String)
            Dim lstrValue As String = If(value, "")
            _RechnungsAdresse = lstrValue.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Trim(ControlChars.Cr)
        End Set
    End Property
    ''' <summary>
    ''' Mirrors Angebotssumme but sums the actual Ist values. A non-zero PauschPreis again overrides
    ''' the parts.
    ''' </summary>
    Public ReadOnly Property Rechnungssumme As Double
        Get
            If PauschPreis = 0.0 Then
                Return Ist_KostenGesamt + Ist_GewinnGesamt + Ist_Ausloese
            Else
                Return PauschPreis
            End If
        End Get
    End Property
    Public Property RechnungsNr As String = ""
    Public Property RecordNr As Integer
    Public Property Soll_Ausloese As Double
    Public Property Soll_GewinnGesamt As Double
    Public Property Soll_KostenGesamt As Double
    Private mstrStatus As String = ""
    Public Property Status As String
        Set(pValue As String)
            ' Anything from the first "|" onwards is discarded. For example, "Angebot gedruckt|2"
            ' is stored as "Angebot gedruckt".
            pValue = If(pValue, "")
            Dim lintPos As Integer = pValue.IndexOf("|")
            If lintPos >= 0 Then
                pValue = Left(pValue, lintPos)
            End If
            mstrStatus = pValue
            ' Resets the cached mapping so that the next ProjektStatus read maps the new text.
            mProjektStatus = Nothing
        End Set
        Get
            Return mstrStatus
        End Get
    End Property
    ''' <summary>
    ''' Cache for ProjektStatus; Nothing means the current Status has not been mapped yet.
    ''' </summary>
    Private mProjektStatus As EnumProjektStatus? = Nothing
    Public ReadOnly Property ProjektStatus As EnumProjektStatus
        Get
            If Not mProjektStatus.HasValue Then
                ' Only the listed texts are recognised, and both "Schlußrechnung gedruckt" and
                ' "Rechnung gedruckt" map to Schlußrechnung. An empty or unlisted Status yields
                ' Kein, which is then cached like any other result.
                Select Case Status
                    Case "Erfassung"
                        mProjektStatus = EnumProjektStatus.Erfassung
                    Case "Akquise"
                        mProjektStatus = EnumProjektStatus.Akquise
                    Case "Erfassung beendet"
                        mProjektStatus = EnumProjektStatus.ErfassungBeendet
                    Case "Anfrage"
                        mProjektStatus = EnumProjektStatus.Anfrage
                    Case "Angebot gedruckt"
                        mProjektStatus = EnumProjektStatus.Angebot
                    Case "Auftragsbestätigung gedruckt"
                        mProjektStatus = EnumProjektStatus.Auftragsbestätigung
                    Case "Arbeitsvorbereitung"
                        mProjektStatus = EnumProjektStatus.Arbeitsvorbereitung
                    Case "Arbeitsauftrag gedruckt"
                        mProjektStatus = EnumProjektStatus.Arbeitsauftrag
                    Case "in Bearbeitung"
                        mProjektStatus = EnumProjektStatus.Bearbeitung
                    Case "Lieferschein gedruckt"
                        mProjektStatus = EnumProjektStatus.Lieferschein
                    Case "Aufmaß"
                        mProjektStatus = EnumProjektStatus.Aufmaß
                    Case "Teilrechnung gedruckt"
                        mProjektStatus = EnumProjektStatus.Teilrechnung
                    Case "Arbeiten abgeschlossen"
                        mProjektStatus = EnumProjektStatus.ArbeitenAbgeschlossen
                    Case "Schlußrechnung gedruckt", "Rechnung gedruckt"
                        mProjektStatus = EnumProjektStatus.Schlußrechnung
                    Case "Gutschrift gedruckt"
                        mProjektStatus = EnumProjektStatus.Gutschrift
                    Case "Absage"
                        mProjektStatus = EnumProjektStatus.Absage
                    Case Else
                        mProjektStatus = EnumProjektStatus.Kein
                End Select
            End If
            Return mProjektStatus.Value
        End Get
    End Property
End Class

End Namespace
