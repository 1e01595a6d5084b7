' Wraps an Arbeitsauftrag entity for display. The key, GUID and RecordNr properties read and write
' straight through to the wrapped entity, while Dokument, Rubrik and the two Ist flags are held
' only in this wrapper. No property raises change notification, so views bound to an instance do
' not see values changed after binding.
Namespace ViewModels
  Public Class ArbeitsauftragViewModel
    ''' <summary>
    ''' Set once in the constructor; a Nothing argument is not rejected, so the pass-through
    ''' properties would then throw NullReferenceException on first access.
    ''' </summary>
    Private ReadOnly _ArbAuf As Common.VB.Data.Entities.Arbeitsauftrag
    Private _Dokument As Dokumentenmanagement.API.Dokument
    Private _DokumentTyp As String
    Private _IstArbeitsauftrag As Boolean
    Private _IstBesuchsbericht As Boolean
    Private _Rubrik As RubrikViewModel
    Public Property AdresseKey As String
      Get
        Return Me._ArbAuf.AdresseKey
      End Get
      Set(value As String)
        Me._ArbAuf.AdresseKey = value
      End Set
    End Property
    Public Property ArbAufRubrikGUID As String
      Get
        Return Me._ArbAuf.ArbAufRubrikGUID
      End Get
      Set(value As String)
        Me._ArbAuf.ArbAufRubrikGUID = value
      End Set
    End Property
    Public Property ArbeitsauftragGUID As String
      Get
        Return Me._ArbAuf.ArbeitsauftragGUID
      End Get
      Set(value As String)
        Me._ArbAuf.ArbeitsauftragGUID = value
      End Set
    End Property
    Public Property AuftragKey As String
      Get
        Return Me._ArbAuf.AuftragKey
      End Get
      Set(value As String)
        Me._ArbAuf.AuftragKey = value
      End Set
    End Property
    ''' <summary>
    ''' Held apart from DokumentGUID; setting either one does not update the other, so callers must
    ''' keep them consistent.
    ''' </summary>
    Public Property Dokument As Dokumentenmanagement.API.Dokument
      Get
        Return Me._Dokument
      End Get
      Set(value As Dokumentenmanagement.API.Dokument)
        Me._Dokument = value
      End Set
    End Property
    Public Property DokumentGUID As String
      Get
        Return Me._ArbAuf.DokumentGUID
      End Get
      Set(value As String)
        Me._ArbAuf.DokumentGUID = value
      End Set
    End Property
    ''' <summary>
    ''' IstArbeitsauftrag and IstBesuchsbericht are independent flags, and nothing here stops both
    ''' from being True.
    ''' </summary>
    Public Property IstArbeitsauftrag As Boolean
      Get
        Return Me._IstArbeitsauftrag
      End Get
      Set(value As Boolean)
        Me._IstArbeitsauftrag = value
      End Set
    End Property
    Public Property IstBesuchsbericht As Boolean
      Get
        Return Me._IstBesuchsbericht
      End Get
      Set(value As Boolean)
        Me._IstBesuchsbericht = value
      End Set
    End Property
    Public Property RecordNr As Integer
      Get
        Return Me._ArbAuf.RecordNr
      End Get
      Set(value As Integer)
        Me._ArbAuf.RecordNr = value
      End Set
    End Property
    ''' <summary>
    ''' Independent of ArbAufRubrikGUID; assigning a Rubrik does not change the GUID stored on the
    ''' entity.
    ''' </summary>
    Public Property Rubrik As RubrikViewModel
      Get
        Return Me._Rubrik
      End Get
      Set(value As RubrikViewModel)
        Me._Rubrik = value
      End Set
    End Property
#Region "Constructor"
    ''' <summary>
    ''' Pass-through setters write to this entity, not to a separate copy held by the wrapper.
    ''' </summary>
    Public Sub New(pArbAuf As Common.VB.Data.Entities.Arbeitsauftrag)
      Me._ArbAuf = pArbAuf
    End Sub
#End Region

  End Class
End Namespace
