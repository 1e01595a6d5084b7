' Adds a YellowTheme flag to the main window view model; its setter goes through SetProperty
' instead of assigning the field directly.
Imports Common.VB

Namespace DrohnenAufmass.ViewModels
    Partial Public Class MainWindowViewModel

        Private _YellowTheme As Boolean

        Public Property YellowTheme() As Boolean
            Get
                Return _YellowTheme
            End Get
            Set(value As Boolean)
                SetProperty(_YellowTheme, value)
            End Set
        End Property

    End Class

End Namespace
