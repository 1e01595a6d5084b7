' Holds the state behind an extra button of a search view: a command for the view to run and a
' flag saying whether running it is allowed. The flag raises a change notification only when its
' value actually changes.
Imports Common.VB.Classes
Imports Telerik.Windows.Controls

Namespace SuchMasken.ViewModels

    ''' <summary>
    ''' PosErfAufrufenCommand raises no change notification, so a command assigned after the view
    ''' has bound to it is not picked up.
    ''' </summary>
    Public Class ProjektReparaturSucheExtraButtonsViewModel
        Inherits PropertyChangedBase

        ''' <summary>
        ''' Passed to OnPropertyChanged, so it must match the property name exactly for bound views
        ''' to react.
        ''' </summary>
        Public Const PosErfAufrufenErlaubtPropertyName = "PosErfAufrufenErlaubt"

        Private _PosErfAufrufenCommand As DelegateCommand
        Private _PosErfAufrufenErlaubt As Boolean

#Region "Properties"

        Public Property PosErfAufrufenCommand As DelegateCommand
            Set(value As DelegateCommand)
                _PosErfAufrufenCommand = value
            End Set
            Get
                Return _PosErfAufrufenCommand
            End Get
        End Property

        Public Property PosErfAufrufenErlaubt As Boolean
            Set
                ' Assigning the current value again raises nothing, so listeners see one
                ' notification per real change.
                If Value <> _PosErfAufrufenErlaubt Then
                    _PosErfAufrufenErlaubt = Value

                    OnPropertyChanged(PosErfAufrufenErlaubtPropertyName)
                End If
            End Set
            Get
                Return _PosErfAufrufenErlaubt
            End Get
        End Property

#End Region

    End Class

End Namespace
