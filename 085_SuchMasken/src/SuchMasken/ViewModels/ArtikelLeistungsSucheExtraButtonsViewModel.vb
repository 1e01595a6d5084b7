Imports Common.VB.Classes
Imports Telerik.Windows.Controls

Namespace SuchMasken.ViewModels
    ''' <summary>
    ''' Steuert die Anzeige der Buttons in der Multifunktionsleiste
    ''' </summary>
    Public Class ArtikelLeistungsSucheExtraButtonsViewModel
        Inherits PropertyChangedBase

#Region "Klassenvariablen"

#End Region


#Region "Properties"

        ''' <summary>
        ''' Befehl "In Zwischenablage verschieben" des ArtikelPreisliste-Elements aufrufen
        ''' </summary>
        ''' <remarks>Nur möglich, wenn Artikelrecherche akitv!</remarks>
        Public Property ZwischenablageCommand As DelegateCommand

        ''' <summary>
        ''' Legt fest, ob die Zwischenablage verwendet werden darf
        ''' </summary>
        Public Property ZwischenablageErlaubt() As Boolean
            Get
                Return _ZwischenablageErlaubt
            End Get
            Set(ByVal value As Boolean)
                ' PropertyChanged is raised only on an actual change, so assigning the same value
                ' again does not notify the bindings of the clipboard button.
                If value <> _ZwischenablageErlaubt Then
                    _ZwischenablageErlaubt = value
                    OnPropertyChanged(ZwischenablageErlaubtPropertyName)
                End If
            End Set
        End Property
        ''' <summary>
        ''' This constant is passed to OnPropertyChanged and must match the property name exactly,
        ''' or WPF bindings will not update.
        ''' </summary>
        Public Const ZwischenablageErlaubtPropertyName As String = "ZwischenablageErlaubt"
        Private _ZwischenablageErlaubt As Boolean

#End Region


#Region "Constructor"

        ''' <summary>
        ''' Neue Instanz anlegen
        ''' </summary>
        Public Sub New()
        End Sub

#End Region

    End Class
End Namespace
