' Wraps either an article or a Leistung in one row object so that both kinds can be listed
' together, and picks a row style per kind. Each constructor fills only one of the two backing
' fields. The read-only properties ask the article first, fall back to the Leistung, and otherwise
' return an empty string, zero or Nothing. Values only a Leistung carries (EHPreis, Fremdkosten,
' Lohnminuten, MatKosten) come back as zero for an article. ArtikelLeistungRowStyleSelector checks
' which field is set and hands the call to one of two lazily built AlternateRowStyleSelector
' instances, one per kind.
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Classes

Namespace SuchMasken.Classes
Public Class ArtikelLeistung

    ''' <summary>
    ''' Set only by the article constructor and Nothing for a Leistung row; SelectStyle tests this
    ''' before Leistung to decide the row kind.
    ''' </summary>
    Public ReadOnly Property Artikel As Artikel
    Public ReadOnly Property EAN_Nummer As String
        Get
            ' The article wins over the Leistung. Since each constructor sets just one field, the
            ' final branch only runs when the constructor was given Nothing.
            If Not IsNothing(_Artikel) Then
                Return _Artikel.EAN_Nummer
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.EAN_Nummer
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Taken from the Leistung's EHPreisKalkuliert; an article has no counterpart, so an article
    ''' row shows 0.0.
    ''' </summary>
    Public ReadOnly Property EHPreis As Double
        Get
            If Not IsNothing(_Leistung) Then
                Return _Leistung.EHPreisKalkuliert
            Else
                Return 0.0
            End If
        End Get
    End Property
    Public ReadOnly Property Festpreis As Double
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.Festpreis
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.Festpreis
            Else
                Return 0.0
            End If
        End Get
    End Property

    Public ReadOnly Property Fremdkosten As Double
        Get
            If Not IsNothing(_Leistung) Then
                Return _Leistung.Fremdkosten
            Else
                Return 0.0
            End If
        End Get
    End Property


    ''' <summary>
    ''' Nullable, so a row wrapping neither object yields Nothing rather than a default date.
    ''' </summary>
    Public ReadOnly Property GeändertWann As Date?
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.GeändertWann
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.GeändertWann
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' An article's text has already had its line breaks replaced by the Artikel setter; a
    ''' Leistung's text is passed through unchanged.
    ''' </summary>
    Public ReadOnly Property Kurztext As String
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.Kurztext
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.Kurztext
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property Lagerbestand As Double
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.Lagerbestand
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.Lagerbestand
            Else
                Return 0.0
            End If
        End Get
    End Property
    Public ReadOnly Property Lagerpreis As Double
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.Lagerpreis
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.Lagerpreis
            Else
                Return 0.0
            End If
        End Get
    End Property

    Public ReadOnly Property Leistung As Leistung
    Public ReadOnly Property Lohnminuten As Double
        Get
            If Not IsNothing(_Leistung) Then
                Return _Leistung.Lohnminuten
            Else
                Return 0.0
            End If
        End Get
    End Property
    Public ReadOnly Property MatchCode As String
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.MatchCode
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.MatchCode
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property MatKosten As Double
        Get
            If Not IsNothing(_Leistung) Then
                Return _Leistung.MatKosten
            Else
                Return 0.0
            End If
        End Get
    End Property
    Public ReadOnly Property Mengeneinheit As String
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.Mengeneinheit
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.Mengeneinheit
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property NettoEK As Double
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.NettoEK
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.NettoEK
            Else
                Return 0.0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Merges the two numbering schemes, ArtikelNr for an article and LeistNr for a Leistung, so a
    ''' single column can show either.
    ''' </summary>
    Public ReadOnly Property Nr As String
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.ArtikelNr
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.LeistNr
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property RecordNr As Integer
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.RecordNr
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.RecordNr
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property Streckenpreis As Double
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.Streckenpreis
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.Streckenpreis
            Else
                Return 0.0
            End If
        End Get
    End Property
    Public ReadOnly Property Warengruppe As String
        Get
            If Not IsNothing(_Artikel) Then
                Return _Artikel.Warengruppe
            ElseIf Not IsNothing(_Leistung) Then
                Return _Leistung.Warengruppe
            Else
                Return String.Empty
            End If
        End Get
    End Property


    ''' <summary>
    ''' Only _Artikel is set; Leistung stays Nothing, and that is what the getters and the style
    ''' selector rely on to tell the kind.
    ''' </summary>
    Public Sub New(pArtikel As Artikel)
        _Artikel = pArtikel
    End Sub

    ''' <summary>
    ''' Only _Leistung is set, so every getter skips its article branch for this row.
    ''' </summary>
    Public Sub New(pLeistung As Leistung)
        _Leistung = pLeistung
    End Sub

End Class

''' <summary>
''' Article rows alternate between ArtikelRowStyle and ArtikelAlternateRowStyle, and Leistung rows
''' alternate between the Leistung pair.
''' </summary>
Public Class ArtikelLeistungRowStyleSelector
    Inherits StyleSelector

    ''' <summary>
    ''' Built on first use from the style properties, so those must be assigned before the first row
    ''' is styled; a style assigned afterwards does not reach the cached selector.
    ''' </summary>
    Private _ArtikelAlternateRowStyleSelector As AlternateRowStyleSelector
    Private _LeistungAlternateRowStyleSelector As AlternateRowStyleSelector


    Public Property ArtikelAlternateRowStyle As Style
    Public Property ArtikelRowStyle As Style

    Public Property LeistungAlternateRowStyle As Style
    Public Property LeistungRowStyle As Style

    Private ReadOnly Property ArtikelAlternateRowStyleSelector As AlternateRowStyleSelector
        Get
            If IsNothing(_ArtikelAlternateRowStyleSelector) Then
                _ArtikelAlternateRowStyleSelector = New AlternateRowStyleSelector With {.RowStyle = Me.ArtikelRowStyle,
                                                                                                   .AlternateRowStyle = Me.ArtikelAlternateRowStyle}
            End If
            Return _ArtikelAlternateRowStyleSelector
        End Get
    End Property

    Private ReadOnly Property LeistungAlternateRowStyleSelector As AlternateRowStyleSelector
        Get
            If IsNothing(_LeistungAlternateRowStyleSelector) Then
                _LeistungAlternateRowStyleSelector = New AlternateRowStyleSelector With {.RowStyle = Me.LeistungRowStyle,
                                                                                                         .AlternateRowStyle = Me.LeistungAlternateRowStyle}
            End If
            Return _LeistungAlternateRowStyleSelector
        End Get
    End Property

    ''' <summary>
    ''' Items that are not an ArtikelLeistung, or that wrap neither kind, fall through and get
    ''' Nothing, so no style is chosen here.
    ''' </summary>
    Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
        Dim mArtikelLeistung As ArtikelLeistung = TryCast(item, ArtikelLeistung)
        If Not IsNothing(mArtikelLeistung) Then
            If Not IsNothing(mArtikelLeistung.Artikel) Then
                ' The item and container are passed on unchanged; which of the two article styles
                ' results is left to AlternateRowStyleSelector.
                Return Me.ArtikelAlternateRowStyleSelector.SelectStyle(item, container)
            ElseIf Not IsNothing(mArtikelLeistung.Leistung) Then
                Return Me.LeistungAlternateRowStyleSelector.SelectStyle(item, container)
            End If
        End If
        Return Nothing
    End Function

End Class
End Namespace
