' Holds the three switches that CodexImageViewer binds by property name to its two navigation
' buttons and its context menu. Each setter raises PropertyChanged, so a change made by the host
' shows at once. Both navigation flags start False and the context menu flag starts True.
Imports Common.VB.Classes

Namespace ViewModels

    ''' <summary>
    ''' What the host allows in Views.CodexImageViewer (its DataContext): the previous/next buttons and the context menu.
    ''' </summary>
    Public Class CodexImageViewerViewModel
        Inherits PropertyChangedBase

        Private _CanGoToPrevImg As Boolean
        Public Property CanGoToPrevImg As Boolean
            Get
                Return _CanGoToPrevImg
            End Get
            Set(value As Boolean)
                _CanGoToPrevImg = value
                ' Raised on every set, even when the value is unchanged.
                OnPropertyChanged(NameOf(CanGoToPrevImg))
            End Set
        End Property

        Private _CanGoToNextImg As Boolean
        Public Property CanGoToNextImg As Boolean
            Get
                Return _CanGoToNextImg
            End Get
            Set(value As Boolean)
                _CanGoToNextImg = value
                OnPropertyChanged(NameOf(CanGoToNextImg))
            End Set
        End Property

        Private _IsContextMenuEnabled As Boolean = True
        Public Property IsContextMenuEnabled As Boolean
            Get
                Return _IsContextMenuEnabled
            End Get
            Set(value As Boolean)
                _IsContextMenuEnabled = value
                OnPropertyChanged(NameOf(IsContextMenuEnabled))
            End Set
        End Property

    End Class

End Namespace
