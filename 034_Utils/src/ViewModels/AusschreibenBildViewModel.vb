' Wraps an AusschreibenBild model for binding. Number, extension and path read from and write to
' the model, raising change notifications only when the value differs. The selection flag lives
' only in this view model, and the XML writer exports just the selected images.
Imports Telerik.Windows.Controls

Namespace ViewModels
Public Class AusschreibenBildViewModel
    Inherits ViewModelBase

#Region " Fields "

    Private ReadOnly _Model As DataClasses.AusschreibenBild
    Private _IstSelektiert As Boolean

#End Region ' Fields

#Region " Constructor "

    ''' <summary>
    ''' Creates a fresh model, so the image starts with default values.
    ''' </summary>
    Public Sub New()
        Me.New(New DataClasses.AusschreibenBild)
    End Sub

    Public Sub New(pModel As DataClasses.AusschreibenBild)
        _Model = pModel
    End Sub

#End Region ' Constructor

#Region " Properties "

    ''' <summary>
    ''' Derived from BildNr, e.g. 3 gives "3. Bild", which is why the BildNr setter also raises
    ''' BildBez.
    ''' </summary>
    Public ReadOnly Property BildBez As String
        Get
            Return String.Format("{0}. Bild", _Model.BildNr)
        End Get
    End Property

    Public Property BildNr As Integer
        Get
            Return _Model.BildNr
        End Get
        Set(value As Integer)
            If value <> _Model.BildNr Then
                _Model.BildNr = value
                RaisePropertyChanged("BildNr")
                RaisePropertyChanged("BildBez")
            End If
        End Set
    End Property

    Public Property DateiEndung As String
        Get
            Return _Model.DateiEndung
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so replacing one
            ' with the other leaves the model unchanged and raises nothing.
            If value <> _Model.DateiEndung Then
                _Model.DateiEndung = value
                RaisePropertyChanged("DateiEndung")
            End If
        End Set
    End Property

    Public Property DateiPfad As String
        Get
            Return _Model.DateiPfad
        End Get
        Set(value As String)
            If value <> _Model.DateiPfad Then
                _Model.DateiPfad = value
                RaisePropertyChanged("DateiPfad")
            End If
        End Set
    End Property

    Public Property IstSelektiert As Boolean
        Get
            Return _IstSelektiert
        End Get
        Set(value As Boolean)
            If value <> _IstSelektiert Then
                _IstSelektiert = value
                RaisePropertyChanged("IstSelektiert")
            End If
        End Set
    End Property

#End Region ' Properties

End Class ' AusschreibenBildViewModel
End Namespace
