' Wraps an AusschreibenPosition model for binding and keeps the position type PosArt and a
' collection of image view models alongside it. Most properties read and write the model. A setter
' acts only when the value differs, then raises its own change notification plus those of
' dependent read-only properties such as Bezeichnung and IstTitel. Article number, short text and
' unit are capped at fixed lengths, both on construction and on every set.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports Telerik.Windows.Controls

Namespace ViewModels
Public Class AusschreibenPositionViewModel
    Inherits ViewModelBase

#Region " Consts "

    ''' <summary>
    ''' Longer text is cut to these lengths with Left, not rejected.
    ''' </summary>
    Public Const ArtikelNrMaxLen As Integer = 20
    Public Const EinheitMaxLen As Integer = 10
    Public Const KurztextMaxLen As Integer = 80

#End Region ' Consts

#Region " Fields "

    Private ReadOnly _Bilder As ObservableCollection(Of AusschreibenBildViewModel)
    Private ReadOnly _Model As DataClasses.AusschreibenPosition
    ''' <summary>
    ''' Kept here rather than in the model, so it comes only from the constructor argument and the
    ''' setter.
    ''' </summary>
    Private _PosArt As String

#End Region ' Fields

#Region " Constructor "

    Public Sub New(pstrPosArt As String)
        Me.New(New DataClasses.AusschreibenPosition, pstrPosArt)
    End Sub

    Public Sub New(pModel As DataClasses.AusschreibenPosition, pstrPosArt As String)
        _Model = pModel
        _PosArt = pstrPosArt
        ' The images are copied into a new collection on construction; adding or removing entries
        ' in Bilder later does not change the model's list, though each wrapper still writes to
        ' its own model image.
        _Bilder = New ObservableCollection(Of AusschreibenBildViewModel)(pModel.Bilder.Select(Function(b As DataClasses.AusschreibenBild) As AusschreibenBildViewModel
                                                                                                  Return New AusschreibenBildViewModel(b)
                                                                                              End Function))
        ' Applies the length caps to data already in the model; a 100-character Kurztext differs
        ' from its first 80 characters, so the setter stores the cut text, while values within the
        ' limit are left as they are.
        ArtikelNr = Left(ArtikelNr, ArtikelNrMaxLen)
        Kurztext = Left(Kurztext, KurztextMaxLen)
        Einheit = Left(Einheit, EinheitMaxLen)
    End Sub

#End Region ' Constructor

#Region " Properties "

    Public Property ArtikelNr As String
        Get
            Return _Model.ArtikelNr
        End Get
        Set(value As String)
            If value <> _Model.ArtikelNr Then
                _Model.ArtikelNr = Left(value, ArtikelNrMaxLen)
                RaisePropertyChanged("ArtikelNr")
                RaisePropertyChanged("Bezeichnung")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A title (PosArt T) shows e.g. A1: Dach; any other row shows Menge with two decimals in the
    ''' current culture, then unit and short text, so 2.5, m and Rohr give 2.50 m Rohr or 2,50 m
    ''' Rohr.
    ''' </summary>
    Public ReadOnly Property Bezeichnung As String
        Get
            If IstTitel Then
                Return String.Format("{0}: {1}", ArtikelNr, Kurztext)
            Else
                Return String.Format("{0:F2} {1} {2}", Menge, Einheit, Kurztext)
            End If
        End Get
    End Property

    Public ReadOnly Property Bilder As ObservableCollection(Of AusschreibenBildViewModel)
        Get
            Return _Bilder
        End Get
    End Property

#Region " Neue Datenbankstruktur "

    Public Property CatalogItem As String
        Get
            Return _Model.CatalogItem
        End Get
        Set(value As String)
            If value <> _Model.CatalogItem Then
                _Model.CatalogItem = value
                RaisePropertyChanged("CatalogItem")
            End If
        End Set
    End Property

#End Region ' Neue Datenbankstruktur

    Public Property Einheit As String
        Get
            Return _Model.Einheit
        End Get
        Set(value As String)
            If value <> _Model.Einheit Then
                _Model.Einheit = Left(value, EinheitMaxLen)
                RaisePropertyChanged("Einheit")
                RaisePropertyChanged("Bezeichnung")
            End If
        End Set
    End Property

    Public ReadOnly Property IstTitel As Boolean
        Get
            ' The comparison is ordinal and case-sensitive, so only an upper-case T marks a title.
            Return String.Equals(PosArt, "T")
        End Get
    End Property

    Public Property Katalog As String
        Get
            Return _Model.Katalog
        End Get
        Set(value As String)
            If value <> _Model.Katalog Then
                _Model.Katalog = value
                RaisePropertyChanged("Katalog")
            End If
        End Set
    End Property

    Public Property Kurztext As String
        Get
            Return _Model.Kurztext
        End Get
        Set(value As String)
            If value <> _Model.Kurztext Then
                _Model.Kurztext = Left(value, KurztextMaxLen)
                RaisePropertyChanged("Kurztext")
                RaisePropertyChanged("Bezeichnung")
            End If
        End Set
    End Property

    Public Property Langtext As String
        Get
            Return _Model.Langtext
        End Get
        Set(value As String)
            If value <> _Model.Langtext Then
                _Model.Langtext = value
                RaisePropertyChanged("Langtext")
            End If
        End Set
    End Property

    Public Property Menge As Double
        Get
            Return _Model.Menge
        End Get
        Set(value As Double)
            If value <> _Model.Menge Then
                _Model.Menge = value
                RaisePropertyChanged("Menge")
                RaisePropertyChanged("Bezeichnung")
            End If
        End Set
    End Property

    Public Property PosArt As String
        Get
            Return _PosArt
        End Get
        Set(value As String)
            ' A change of type switches Bezeichnung between its title and quantity forms, so both
            ' IstTitel and Bezeichnung are announced.
            If value <> _PosArt Then
                _PosArt = value
                RaisePropertyChanged("PosArt")
                RaisePropertyChanged("IstTitel")
                RaisePropertyChanged("Bezeichnung")
            End If
        End Set
    End Property

    Public Property Preis As Double
        Get
            Return _Model.Preis
        End Get
        Set(value As Double)
            If value <> _Model.Preis Then
                _Model.Preis = value
                RaisePropertyChanged("Preis")
            End If
        End Set
    End Property

#End Region ' Properties

End Class ' AusschreibenPositionViewModel
End Namespace
