' Picks a WPF row style for grid rows: inactive rows get one style pair, while active rows get the
' pair for a repair or for a project, depending on which part of the ProjektReparatur item is
' filled. Each style pair is handed to its own AlternateRowStyleSelector, which makes the final
' choice between the plain and the alternate style. Those three selectors are built lazily on
' first use from the style properties as they are at that moment. Set the style properties before
' the grid first asks for a style, because later changes to them are not seen once a selector
' exists.
Imports SuchMasken.Common.VB.Classes
Imports System.Windows
Imports System.Windows.Controls

Namespace SuchMasken.Classes

    ''' <summary>
    ''' Style selector whose choice depends on the global IsActive flag and on the content of each
    ''' row item.
    ''' </summary>
    Public Class ProjektReparaturRowStyleSelector
        Inherits StyleSelector

#Region "public Properties"

        Public Property InactiveAlternateRowStyle() As Windows.Style
        Public Property InactiveRowStyle() As Windows.Style
        ''' <summary>
        ''' When False, every row uses the inactive style pair, whatever the item contains.
        ''' </summary>
        Public Property IsActive() As Boolean

        Public Property ProjektAlternateRowStyle() As Windows.Style
        Public Property ProjektRowStyle() As Windows.Style

        Public Property ReparaturAlternateRowStyle() As Windows.Style
        Public Property ReparaturRowStyle() As Windows.Style
#End Region

#Region "private Properties"

        ''' <summary>
        ''' Created on first access only, and keeps the InactiveRowStyle and
        ''' InactiveAlternateRowStyle values it saw then.
        ''' </summary>
        Private ReadOnly Property InactiveAlternateRowStyleSelector() As Common.VB.Classes.AlternateRowStyleSelector
            Get
                If IsNothing(_InactiveAlternateRowStyleSelector) Then
                    _InactiveAlternateRowStyleSelector = New AlternateRowStyleSelector With {.RowStyle = InactiveRowStyle, .AlternateRowStyle = InactiveAlternateRowStyle}
                End If
                Return _InactiveAlternateRowStyleSelector
            End Get
        End Property
        Private _InactiveAlternateRowStyleSelector As AlternateRowStyleSelector

        ''' <summary>
        ''' Same lazy pattern as the inactive selector, built from the Projekt style pair.
        ''' </summary>
        Private ReadOnly Property ProjektAlternateRowStyleSelector() As Common.VB.Classes.AlternateRowStyleSelector
            Get
                If IsNothing(_ProjektAlternateRowStyleSelector) Then
                    _ProjektAlternateRowStyleSelector = New AlternateRowStyleSelector With {.RowStyle = ProjektRowStyle, .AlternateRowStyle = ProjektAlternateRowStyle}
                End If
                Return _ProjektAlternateRowStyleSelector
            End Get
        End Property
        Private _ProjektAlternateRowStyleSelector As AlternateRowStyleSelector

        ''' <summary>
        ''' Same lazy pattern, built from the Reparatur style pair.
        ''' </summary>
        Private ReadOnly Property ReparaturAlternateRowStyleSelector() As Common.VB.Classes.AlternateRowStyleSelector
            Get
                If IsNothing(_ReparaturAlternateRowStyleSelector) Then
                    _ReparaturAlternateRowStyleSelector = New AlternateRowStyleSelector With {.RowStyle = ReparaturRowStyle, .AlternateRowStyle = ReparaturAlternateRowStyle}
                End If
                Return _ReparaturAlternateRowStyleSelector
            End Get
        End Property
        Private _ReparaturAlternateRowStyleSelector As AlternateRowStyleSelector

#End Region

        Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
            ' The inactive check comes first, so even items that are not ProjektReparatur get the
            ' inactive styling while IsActive is False.
            If Not IsActive Then
                Return InactiveAlternateRowStyleSelector.SelectStyle(item, container)
            End If

            Dim ProjektReparaturItem = TryCast(item, ProjektReparatur)
            If Not IsNothing(ProjektReparaturItem) Then
                ' Reparatur is checked before Projekt, so an item that holds both is styled as a
                ' repair.
                If Not IsNothing(ProjektReparaturItem.Reparatur) Then
                    Return ReparaturAlternateRowStyleSelector.SelectStyle(item, container)
                ElseIf Not IsNothing(ProjektReparaturItem.Projekt) Then
                    Return ProjektAlternateRowStyleSelector.SelectStyle(item, container)
                End If
            End If

            ' Reached for active rows whose item is not a ProjektReparatur, or has neither part
            ' set; no selected style is returned then.
            Return Nothing
        End Function

    End Class

End Namespace
