' Wraps data entities for binding. ArbeitsauftragViewModel forwards its key, GUID and record
' properties straight to the Arbeitsauftrag it wraps. It keeps the related Dokument and
' RubrikViewModel in its own fields, and it raises no change notifications. RubrikViewModel
' forwards to an ArbAufRubrik and relays the entity's PropertyChanged events under the same names.
' When Farbe changes, it also announces FarbeBrush. The constructor subscribes to the entity, so
' the entity keeps the view model reachable for as long as the entity lives.
Imports Common.VB.Data.Entities
Imports CommonPlanBZP.EnumObjects
Imports Dokumentenmanagement.API

Namespace ViewModels
  Public Class ArbeitsauftragViewModel
    ''' <summary>
    ''' Set once in the constructor. Every forwarding property reads and writes this entity, so
    ''' wrapping Nothing makes them throw NullReferenceException.
    ''' </summary>
    Private ReadOnly _ArbAuf As Arbeitsauftrag
    ''' <summary>
    ''' Kept only in the view model. Setting Dokument does not change DokumentGUID on the entity.
    ''' </summary>
    Private _Dokument As Dokument
    Private _Rubrik As RubrikViewModel

#Region "Properties"

    ''' <summary>
    ''' Setters write straight through to the entity and raise no notification from this class,
    ''' which does not derive from PropertyChangedBase.
    ''' </summary>
    Public Property AdresseKey As String
      Get
        Return _ArbAuf.AdresseKey
      End Get
      Set(value As String)
        Me._ArbAuf.AdresseKey = value
      End Set
    End Property

    Public Property ArbAufRubrikGUID As String
      Get
        Return _ArbAuf.ArbAufRubrikGUID
      End Get
      Set(value As String)
        Me._ArbAuf.ArbAufRubrikGUID = value
      End Set
    End Property

    Public Property ArbeitsauftragGUID As String
      Get
        Return _ArbAuf.ArbeitsauftragGUID
      End Get
      Set(value As String)
        Me._ArbAuf.ArbeitsauftragGUID = value
      End Set
    End Property

    Public Property AuftragKey As String
      Get
        Return _ArbAuf.AuftragKey
      End Get
      Set(value As String)
        Me._ArbAuf.AuftragKey = value
      End Set
    End Property

    Public Property Dokument As Dokument
      Get
        Return _Dokument
      End Get
      Set(value As Dokument)
        Me._Dokument = value
      End Set
    End Property

    Public Property DokumentGUID As String
      Get
        Return _ArbAuf.DokumentGUID
      End Get
      Set(value As String)
        Me._ArbAuf.DokumentGUID = value
      End Set
    End Property

    Public Property RecordNr As Integer
      Get
        Return _ArbAuf.RecordNr
      End Get
      Set(value As Integer)
        Me._ArbAuf.RecordNr = value
      End Set
    End Property

    Public Property Rubrik As RubrikViewModel
      Get
        Return _Rubrik
      End Get
      Set(value As RubrikViewModel)
        Me._Rubrik = value
      End Set
    End Property

#End Region

#Region "Construction"
    Public Sub New(pArbAuf As Arbeitsauftrag)
      Me._ArbAuf = pArbAuf
    End Sub
#End Region

  End Class

  Public Class RubrikViewModel
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' All forwarding properties below go through this entity. Their setters raise nothing
    ''' themselves; any notification comes from the entity and is relayed by
    ''' Evt_Model_PropertyChanged.
    ''' </summary>
    Public ReadOnly Property Model As ArbAufRubrik

#Region "Properties"

    Public Property ArbAufRubrikGUID As String
      Get
        Return Me.Model.ArbAufRubrikGUID
      End Get
      Set(value As String)
        Me.Model.ArbAufRubrikGUID = value
      End Set
    End Property

    Public Property Bezeichnung As String
      Get
        Return Me.Model.Bezeichnung
      End Get
      Set(value As String)
        Me.Model.Bezeichnung = value
      End Set
    End Property

    Public Property Farbe As String
      Get
        Return Me.Model.Farbe
      End Get
      Set(value As String)
        Me.Model.Farbe = value
      End Set
    End Property

    Public Property KurzBezeichnung As String
      Get
        Return Me.Model.KurzBezeichnung
      End Get
      Set(value As String)
        Me.Model.KurzBezeichnung = value
      End Set
    End Property

    ''' <summary>
    ''' Builds a new brush on every read. Empty, Nothing or unparsable Farbe yields white; "Red" or
    ''' "#FF0000" yields red.
    ''' </summary>
    Public ReadOnly Property FarbeBrush As System.Windows.Media.Brush
      Get
        Dim oBrush As System.Windows.Media.Brush
        oBrush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        If String.IsNullOrEmpty(Me.Farbe) = False Then
          ' An invalid colour string makes ConvertFromString throw. The empty Catch keeps the
          ' white default instead.
          Try : oBrush = CType(New System.Windows.Media.BrushConverter().ConvertFromString(Me.Farbe), System.Windows.Media.Brush) : Catch : End Try
        End If
        Return oBrush
      End Get
    End Property

    Public Property RecordNr As Integer
      Get
        Return Me.Model.RecordNr
      End Get
      Set(value As Integer)
        Me.Model.RecordNr = value
      End Set
    End Property

#End Region

#Region "Event-Handler"

    ''' <summary>
    ''' Ignores senders that are not an ArbAufRubrik. FarbeBrush is computed with no notification of
    ''' its own, so it is announced whenever Farbe changes.
    ''' </summary>
    Private Sub Evt_Model_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
      Dim oRubrik As Common.VB.Data.Entities.ArbAufRubrik
      oRubrik = TryCast(sender, Common.VB.Data.Entities.ArbAufRubrik)
      If IsNothing(oRubrik) = False Then
        Me.OnPropertyChanged(e.PropertyName)
        Select Case e.PropertyName
          Case "Farbe"
            Me.OnPropertyChanged("FarbeBrush")
        End Select
      End If
    End Sub

#End Region

#Region "Construction"
    Public Sub New(pModel As Common.VB.Data.Entities.ArbAufRubrik)
      Me.Model = pModel
      ' The entity now holds a delegate to this view model, which keeps it from being collected
      ' while the entity lives.
      AddHandler pModel.PropertyChanged, AddressOf Evt_Model_PropertyChanged
    End Sub
#End Region

  End Class

End Namespace
