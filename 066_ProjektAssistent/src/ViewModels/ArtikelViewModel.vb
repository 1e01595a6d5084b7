' Wraps one Artikel entity for the list and adds a selection flag plus two quantities, IstMenge
' and SollMenge, that set or clear that flag. It listens to the entity's PropertyChanged and
' re-announces MitBild and IstRtfLangtext when ArtikelBild or Langtext change, because both are
' computed from those. The Model setter moves that listener whenever a different entity is
' assigned.
Option Explicit On
Option Strict On

Imports System.Diagnostics.CodeAnalysis
Imports System.ComponentModel

Imports GalaSoft.MvvmLight.Messaging
Imports GalaSoft.MvvmLight.Command

Imports MeldaRo.Entities

Namespace ViewModels

    Public Class ArtikelViewModel

        Inherits Common.Classes.PropertyChangedBase

#Region " Deklarationen [Region]"

#Region " Konstanten [Region]"
#End Region


#Region " Members [Region]"


#Region " Factories [Region]"
#End Region


#Region " Others [Region]"

        Private _IstMenge As Double = 0

#End Region


#End Region

#End Region


#Region " Eigenschaften [Region]"


#Region " Model [Region]"

        Public Const ModelPropertyName As String = "Model"

        Private _Model As Artikel

        Public Property Model() As Artikel
            Get
                Return _Model
            End Get

            Set(ByVal value As Artikel)
                ' Detaching first means a replaced entity no longer raises notifications here.
                If _Model IsNot Nothing Then RemoveHandler DirectCast(_Model, Common.Classes.PropertyChangedBase).PropertyChanged, AddressOf Evt_Model_PropertyChanged
                _Model = value
                If _Model IsNot Nothing Then AddHandler DirectCast(_Model, Common.Classes.PropertyChangedBase).PropertyChanged, AddressOf Evt_Model_PropertyChanged
                OnPropertyChanged("")
            End Set
        End Property

#End Region


        Private _IsSelected As Boolean
        Public Const IsSelectedPropertyName As String = "IsSelected"
        ''' <summary>
        ''' No equality check: every assignment raises IsSelected, and the collection view model
        ''' reacts by rebuilding its selection list.
        ''' </summary>
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                OnPropertyChanged(IsSelectedPropertyName)
            End Set
        End Property

        Public Const IstMengePropertyName As String = "IstMenge"

        Public Property IstMenge As Double
            Get
                Return _IstMenge
            End Get

            Set(ByVal value As Double)
                ' A nonzero amount selects an unselected item; a selected item is deselected only
                ' when a change leaves both IstMenge and SollMenge at 0. Example: IstMenge 2
                ' selects the item, and setting it back to 0 while SollMenge is 0 deselects it.
                If value = _IstMenge Then Exit Property
                _IstMenge = value
                OnPropertyChanged(IstMengePropertyName)

                ' Abhängigkeit Auswahl festlegen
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


        Public Const IstRtfLangtextPropertyName As String = "IstRtfLangtext"

        Public ReadOnly Property IstRtfLangtext As Boolean
            Get
                ' True only when Langtext starts with the RTF header {\rtf; null or empty text
                ' counts as plain.
                If String.IsNullOrEmpty(Model.Langtext) Then Return False
                Return Left(Model.Langtext, 5) = "{\rtf"
            End Get
        End Property


        Public Const MitBildPropertyName As String = "MitBild"

        Public ReadOnly Property MitBild As Boolean
            Get
                ' True when an ArtikelBild exists and has a non-empty BildPfad; the file itself is
                ' not checked.
                If IsNothing(Model.ArtikelBild) OrElse String.IsNullOrEmpty(Model.ArtikelBild.BildPfad) Then Return False
                Return True
            End Get
        End Property

        Public Const SollMengePropertyName As String = "SollMenge"

        Private _SollMenge As Double = 0
        Public Property SollMenge As Double
            Get
                Return _SollMenge
            End Get

            Set(ByVal value As Double)
                ' Same rule as IstMenge, triggered by SollMenge.
                If value = _SollMenge Then Exit Property
                _SollMenge = value
                OnPropertyChanged(SollMengePropertyName)

                ' Abhängigkeit Auswahl festlegen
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

#End Region


#Region " Methoden [Region]"

        ''' <summary>
        ''' Maps entity property names to the dependent view-model properties; other entity changes
        ''' are not forwarded.
        ''' </summary>
        Private Sub Evt_Model_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Select Case e.PropertyName
                Case NameOf(Artikel.ArtikelBild)
                    OnPropertyChanged(MitBildPropertyName)
                Case NameOf(Artikel.Langtext)
                    OnPropertyChanged(IstRtfLangtextPropertyName)
            End Select
        End Sub

#End Region


#Region " Konstruktor [Region]"

        Public Sub New(pModel As Artikel)
            MyBase.New()
            ' The field is set directly, so construction raises no PropertyChanged.
            Me._Model = pModel
            ' Artikel must derive from PropertyChangedBase, or DirectCast throws. The handler is
            ' attached here and moved to any model later assigned to the Model property.
            AddHandler DirectCast(Me._Model, Common.Classes.PropertyChangedBase).PropertyChanged, AddressOf Evt_Model_PropertyChanged
        End Sub


#End Region

    End Class

End Namespace
