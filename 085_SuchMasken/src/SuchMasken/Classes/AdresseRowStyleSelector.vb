' Chooses a WPF row style for each Adresse row in a grid: while IsActive is False every row gets
' the inactive style pair, otherwise the row's Adressgruppe picks one of five group style pairs.
' For each pair, the choice between the row style and the alternate row style is left to an
' AlternateRowStyleSelector. That selector is created lazily from the matching pair of Style
' properties the first time the pair is needed. So the Style properties should be set before the
' grid first asks for a style of that pair.
Imports System.Windows
Imports Common.VB.Classes

Namespace SuchMasken.Classes
    ''' <summary>
    ''' Picks a grid row style by the address group of the row, with alternating styles per group.
    ''' Each group needs both its row style and its alternate row style set.
    ''' </summary>
    Public Class AdresseRowStyleSelector
        Inherits System.Windows.Controls.StyleSelector


#Region "Properties"
        ''' <summary>
        ''' Read together with ArchitektRowStyle only once, when the Architekt selector is first
        ''' built.
        ''' </summary>
        Public Property ArchitektAlternateRowStyle As Style

        Public Property ArchitektRowStyle As Style

        Public Property InactiveAlternateRowStyle As Style

        Public Property InactiveRowStyle As Style

        Public Property InteressentAlternateRowStyle As Style

        Public Property InteressentRowStyle As Style

        ''' <summary>
        ''' False by default, so all rows get the inactive styles until this is set to True.
        ''' </summary>
        Public Property IsActive As Boolean

        Public Property KundeAlternateRowStyle As Style

        Public Property KundeRowStyle As Style

        Public Property LieferantAlternateRowStyle As Style

        Public Property LieferantRowStyle As Style

        Public Property SonstigeAlternateRowStyle As Style

        ''' <summary>
        ''' Used only while IsActive is True and the row's Adressgruppe is Sonstige.
        ''' </summary>
        Public Property SonstigeRowStyle As Style

#End Region

        ''' <summary>
        ''' These selectors are built on first use and then cached. Style properties changed after
        ''' the first SelectStyle call are not picked up.
        ''' </summary>
        Private _ArchitektAlternateRowStyleSelector As AlternateRowStyleSelector

        ''' <summary>
        ''' Built from the inactive pair on the first call made while IsActive is False. It stays
        ''' unbuilt if IsActive is True on every call.
        ''' </summary>
        Private _InactiveAlternateRowStyleSelector As AlternateRowStyleSelector

        Private _InteressentAlternateRowStyleSelector As AlternateRowStyleSelector

        Private _KundeAlternateRowStyleSelector As AlternateRowStyleSelector

        Private _LieferantAlternateRowStyleSelector As AlternateRowStyleSelector

        Private _SonstigeAlternateRowStyleSelector As AlternateRowStyleSelector

        Private ReadOnly Property ArchitektAlternateRowStyleSelector As AlternateRowStyleSelector
            Get
                ' Each group's selector is created on that group's first row, not on the first
                ' SelectStyle call overall. For example, if a Kunde row is styled first,
                ' ArchitektRowStyle can still be changed and take effect until the first Architekt
                ' row arrives.
                If IsNothing(_ArchitektAlternateRowStyleSelector) Then _ArchitektAlternateRowStyleSelector = New AlternateRowStyleSelector() With {.RowStyle = ArchitektRowStyle, .AlternateRowStyle = ArchitektAlternateRowStyle}
                Return _ArchitektAlternateRowStyleSelector
            End Get
        End Property

        Private ReadOnly Property InactiveAlternateRowStyleSelector As AlternateRowStyleSelector
            Get
                If IsNothing(_InactiveAlternateRowStyleSelector) Then _InactiveAlternateRowStyleSelector = New AlternateRowStyleSelector() With {.RowStyle = InactiveRowStyle, .AlternateRowStyle = InactiveAlternateRowStyle}
                Return _InactiveAlternateRowStyleSelector
            End Get
        End Property

        Private ReadOnly Property InteressentAlternateRowStyleSelector As AlternateRowStyleSelector
            Get
                If IsNothing(_InteressentAlternateRowStyleSelector) Then _InteressentAlternateRowStyleSelector = New AlternateRowStyleSelector() With {.RowStyle = InteressentRowStyle, .AlternateRowStyle = InteressentAlternateRowStyle}
                Return _InteressentAlternateRowStyleSelector
            End Get
        End Property

        Private ReadOnly Property KundeAlternateRowStyleSelector As AlternateRowStyleSelector
            Get
                If IsNothing(_KundeAlternateRowStyleSelector) Then _KundeAlternateRowStyleSelector = New AlternateRowStyleSelector() With {.RowStyle = KundeRowStyle, .AlternateRowStyle = KundeAlternateRowStyle}
                Return _KundeAlternateRowStyleSelector
            End Get
        End Property

        Private ReadOnly Property LieferantAlternateRowStyleSelector As AlternateRowStyleSelector
            Get
                If IsNothing(_LieferantAlternateRowStyleSelector) Then _LieferantAlternateRowStyleSelector = New AlternateRowStyleSelector() With {.RowStyle = LieferantRowStyle, .AlternateRowStyle = LieferantAlternateRowStyle}
                Return _LieferantAlternateRowStyleSelector
            End Get
        End Property

        Private ReadOnly Property SonstigeAlternateRowStyleSelector As AlternateRowStyleSelector
            Get
                If IsNothing(_SonstigeAlternateRowStyleSelector) Then _SonstigeAlternateRowStyleSelector = New AlternateRowStyleSelector() With {.RowStyle = SonstigeRowStyle, .AlternateRowStyle = SonstigeAlternateRowStyle}
                Return _SonstigeAlternateRowStyleSelector
            End Get
        End Property

        ''' <summary>
        ''' Called by WPF for each row. The item is the bound data object and the container is the
        ''' row element. Both are passed unchanged to the chosen inner selector, which decides
        ''' between the row style and the alternate style.
        ''' </summary>
        Public Overrides Function SelectStyle(item As Object, container As DependencyObject) As Style
            ' Checked before the item is looked at, so inactive rows ignore the group and use the
            ' inactive style pair.
            If Not IsActive Then Return InactiveAlternateRowStyleSelector.SelectStyle(item, container)

            ' Rows are expected to be Adresse objects. The cast is used only to read Adressgruppe;
            ' the inner selectors still receive the original item.
            With TryCast(item, Adresse)
                ' Each group maps to its own cached selector. For example, a Lieferant row goes to
                ' LieferantAlternateRowStyleSelector, which on its first use is built from
                ' LieferantRowStyle and LieferantAlternateRowStyle.
                Select Case .Adressgruppe
                    Case EnumAdressgruppe.Kunde
                        Return KundeAlternateRowStyleSelector.SelectStyle(item, container)
                    Case EnumAdressgruppe.Lieferant
                        Return LieferantAlternateRowStyleSelector.SelectStyle(item, container)
                    Case EnumAdressgruppe.Architekt
                        Return ArchitektAlternateRowStyleSelector.SelectStyle(item, container)
                    Case EnumAdressgruppe.Interessent
                        Return InteressentAlternateRowStyleSelector.SelectStyle(item, container)
                    Case EnumAdressgruppe.Sonstige
                        Return SonstigeAlternateRowStyleSelector.SelectStyle(item, container)
                    ' Returning Nothing leaves the row without a selected style.
                    Case Else
                        Return Nothing
                End Select
            End With
        End Function


    End Class
End Namespace
