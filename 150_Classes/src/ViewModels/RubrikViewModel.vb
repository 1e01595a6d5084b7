' Wraps an ArbAufRubrik entity for binding, with every data property reading and writing straight
' through to Model. Setters raise no notification themselves. Instead, the constructor subscribes
' to the model's PropertyChanged, and the handler re-raises each change under the same name,
' adding FarbeBrush whenever Farbe changes.
Namespace ViewModels
  Public Class RubrikViewModel
    Inherits Common.VB.Classes.PropertyChangedBase

#Region "Private Nested Classes"

#End Region

#Region "Private Properties"

#End Region

#Region "Properties"
    ''' <summary>
    ''' Assigned only in the constructor through its backing field, so the wrapper always refers to
    ''' the same entity.
    ''' </summary>
    Public ReadOnly Property Model As Common.VB.Data.Entities.ArbAufRubrik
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
    ''' A new brush is built on every read. It is white when Farbe is empty or Nothing, or when
    ''' BrushConverter cannot parse it: "#FF0000" yields red, while "xyz" throws and falls back to
    ''' white.
    ''' </summary>
    Public ReadOnly Property FarbeBrush As System.Windows.Media.Brush
      Get
        Dim Ergebnis As System.Windows.Media.Brush = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        If Not String.IsNullOrEmpty(Me.Farbe) Then
          Try
            Ergebnis = New System.Windows.Media.BrushConverter().ConvertFromString(Me.Farbe)
          Catch
          End Try
        End If
        Return Ergebnis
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

#Region "Private Methods"
    Private Sub Evt_Model_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
      ' Events from any sender that is not an ArbAufRubrik are ignored.
      If Not IsNothing(TryCast(sender, Common.VB.Data.Entities.ArbAufRubrik)) Then
        ' Re-raising the model's property name works because this wrapper uses the same property
        ' names as the model.
        Me.OnPropertyChanged(e.PropertyName)
        Select Case e.PropertyName
          ' FarbeBrush is computed from Farbe, so it must be announced separately or bound brushes
          ' would keep the old colour.
          Case NameOf(Me.Farbe)
            Me.OnPropertyChanged(NameOf(Me.FarbeBrush))
        End Select
      End If
    End Sub
#End Region

#Region "Command Methods"

#End Region

#Region "Public Methods"

#End Region

#Region "Constructor"
    Public Sub New(pModel As Common.VB.Data.Entities.ArbAufRubrik)
      Me._Model = pModel
      ' A Nothing model throws here.
      AddHandler pModel.PropertyChanged, AddressOf Me.Evt_Model_PropertyChanged
    End Sub

#End Region

  End Class
End Namespace
