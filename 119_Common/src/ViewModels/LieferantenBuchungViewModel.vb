' Wraps a supplier booking model and works out whether its archived document is checked out, and
' by whom, relative to the user and machine given at construction. The checkout record is set from
' outside and must belong to the model's archive GUID. Each assignment raises change notices for
' every property that depends on it. The two flags tell a checkout by this user on this machine
' apart from any other checkout.
Imports Common.VB.Classes
Imports LIC_Check_Interfaces
Imports Dokumentenmanagement.API

Namespace ViewModels
Public Class LieferantenBuchungViewModel
    Inherits PropertyChangedBase

#Region "Declarations"
    ''' <summary>
    ''' Property names used when raising change notices, so callers can compare against them.
    ''' </summary>
    Public Const AusgechecktDurchPropertyName As String = "AusgechecktDurch"
    Public Const DokumentCheckoutPropertyName As String = "DokumentCheckout"
    Public Const IstDokumentExternAusgechecktPropertyName As String = "IstDokumentExternAusgecheckt"
    Public Const IstDokumentLokalAusgechecktPropertyName As String = "IstDokumentLokalAusgecheckt"
    Private _DokumentCheckout As IDokumentCheckout
    Private _MachineName As String
    Private _Model As Classes.LieferantenBuchung
    Private _UserName As String
#End Region 'Declarations

#Region "Properties"
    Public ReadOnly Property AusgechecktDurch As String
        Get
            ' Formats the checkout as user@computer, or an empty string when there is none.
            Return If(Not IsNothing(_DokumentCheckout),
                      _DokumentCheckout.AusgechecktDurch + "@" + _DokumentCheckout.Computer,
                      "")
        End Get
    End Property

    Public Property DokumentCheckout As IDokumentCheckout
        Get
            Return _DokumentCheckout
        End Get
        Set(value As IDokumentCheckout)
            ' Nothing is always accepted and clears the checkout; any other value must carry the
            ' model's GUID, otherwise it throws and the old value stays.
            If Not IsNothing(value) AndAlso Not String.Equals(value.DokumentGUID, _Model.ArchivDMSGUID) Then
                Throw New InvalidOperationException("DokumentCheckout.DokumentGUID <> Model.ArchivDMSGUID")
            End If
            _DokumentCheckout = value
            ' Notices are raised even when the same value is assigned again.
            OnPropertyChanged(DokumentCheckoutPropertyName)
            OnPropertyChanged(IstDokumentLokalAusgechecktPropertyName)
            OnPropertyChanged(IstDokumentExternAusgechecktPropertyName)
            OnPropertyChanged(AusgechecktDurchPropertyName)
        End Set
    End Property

    Public ReadOnly Property IstDokumentExternAusgecheckt As Boolean
        Get
            If IsNothing(_DokumentCheckout) Then
                Return False
            ElseIf String.IsNullOrEmpty(_Model.ArchivDMSGUID) Then
                Return False
            ElseIf Not String.Equals(_DokumentCheckout.DokumentGUID, _Model.ArchivDMSGUID) Then
                Return False
            ElseIf String.Equals(_DokumentCheckout.Computer, _MachineName) _
                   And String.Equals(_DokumentCheckout.AusgechecktDurch, _UserName) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IstDokumentLokalAusgecheckt As Boolean
        Get
            If IsNothing(_DokumentCheckout) Then
                Return False
            ElseIf String.IsNullOrEmpty(_Model.ArchivDMSGUID) Then
                Return False
            ElseIf Not String.Equals(_DokumentCheckout.DokumentGUID, _Model.ArchivDMSGUID) Then
                Return False
            ElseIf Not String.Equals(_DokumentCheckout.AusgechecktDurch, _UserName) Then
                Return False
            ElseIf Not String.Equals(_DokumentCheckout.Computer, _MachineName) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property Model As Classes.LieferantenBuchung
        Get
            Return _Model
        End Get
    End Property
#End Region 'Properties

#Region "Constructor"
    Public Sub New(pModel As Classes.LieferantenBuchung, pstrUserName As String, pstrMachineName As String)
        ' Only the model is required, because the checkout properties read it without a null
        ' check; user and machine names are stored as given.
        If IsNothing(pModel) Then
            Throw New ArgumentNullException(NameOf(pModel))
        End If
        _Model = pModel
        _UserName = pstrUserName
        _MachineName = pstrMachineName
    End Sub
#End Region 'Constructor
End Class
End Namespace
