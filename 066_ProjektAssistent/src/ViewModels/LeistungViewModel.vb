' Wraps a Leistung entity for display and adds a selection flag and planned and actual quantities
' that exist only in this wrapper. Setting either quantity to a nonzero value selects the item,
' and it is deselected only when both quantities are zero. Changes to the entity's Bilder and
' Langtext are passed on as changes to the derived flags MitBildern and IstRtfLangtext. The
' handler that does this moves with the entity whenever Model is replaced.
Imports MeldaRo.Entities
Imports Common.Classes

Namespace ViewModels
  Public Class LeistungViewModel
    Inherits PropertyChangedBase
    Public Const ModelPropertyName As String = "Model"
    Private _Model As Leistung
    Public Const IsSelectedPropertyName As String = "IsSelected"
    Private _IsSelected As Boolean
    Public Const IstMengePropertyName As String = "IstMenge"
    Private _IstMenge As Double = 0

    Public Const IstRtfLangtextPropertyName As String = "IstRtfLangtext"
    Public Const MitBildernPropertyName As String = "MitBildern"

    Public Property Model As Leistung
      Get
        Return _Model
      End Get
      Set(value As Leistung)
        ' Detach from the old entity first, so a replaced model no longer raises notifications
        ' into this wrapper.
        If _Model IsNot Nothing Then RemoveHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
        _Model = value
        If _Model IsNot Nothing Then AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
        ' An empty property name tells bindings that every property may have changed, because the
        ' derived flags depend on Model.
        OnPropertyChanged("") 'alle aktualisieren
      End Set
    End Property


    Public Property IsSelected As Boolean
      Get
        Return _IsSelected
      End Get
      Set(value As Boolean)
        If value = _IsSelected Then Return
        _IsSelected = value
        OnPropertyChanged(IsSelectedPropertyName)
      End Set
    End Property

    Public Property IstMenge As Double
      Get
        Return _IstMenge
      End Get
      Set(value As Double)
        If value = _IstMenge Then Return
        _IstMenge = value
        OnPropertyChanged(IstMengePropertyName)

        ' Example: if IsSelected is False, setting IstMenge to 2 selects the item. Setting it back
        ' to 0 while SollMenge is 3 keeps it selected.
        If IsSelected Then
          If IstMenge = 0 And SollMenge = 0 Then
            IsSelected = False
          End If
        Else
          If IstMenge <> 0 Then
            IsSelected = True
          End If

        End If

      End Set
    End Property

    Public ReadOnly Property IstRtfLangtext As Boolean
      Get
        ' Model must not be Nothing here; a missing or empty Langtext counts as not RTF.
        If String.IsNullOrEmpty(Model.Langtext) Then Return False
        ' RTF text begins with the five characters "{\rtf", so checking the prefix is enough.
        Return Left(Model.Langtext, 5) = "{\rtf"
      End Get
    End Property

    Public ReadOnly Property MitBildern As Boolean
      Get
        If IsNothing(Model.Bilder) Then Return False
        If Model.Bilder.Count > 0 Then Return True
        Return False
      End Get

    End Property

    Public Const SollMengePropertyName As String = "SollMenge"
    Private _SollMenge As Double = 0
    Public Property SollMenge As Double
      Get
        Return _SollMenge
      End Get
      Set(value As Double)
        If value = _SollMenge Then Return
        _SollMenge = value
        OnPropertyChanged(SollMengePropertyName)

        ' Same rule as in IstMenge, so the selection follows whichever quantity was changed.
        If IsSelected Then
          If IstMenge = 0 And SollMenge = 0 Then
            IsSelected = False
          End If
        Else
          If SollMenge <> 0 Then
            IsSelected = True
          End If

        End If

      End Set
    End Property


#Region "Model_Events"

    ''' <summary>
    ''' Only Bilder and Langtext are passed on; other entity changes raise nothing on the wrapper.
    ''' </summary>
    Private Sub Evt_Model_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
      Select Case e.PropertyName
        Case NameOf(Leistung.Bilder)
          OnPropertyChanged(NameOf(MitBildern))
        Case NameOf(Leistung.Langtext)
          OnPropertyChanged(NameOf(IstRtfLangtext))
      End Select
    End Sub

#End Region

    Sub New(pModel As Leistung)
      _Model = pModel
      ' Unlike the Model setter, this attaches without a Nothing check and raises no notification,
      ' so pModel must not be Nothing.
      AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
    End Sub

  End Class
End Namespace
