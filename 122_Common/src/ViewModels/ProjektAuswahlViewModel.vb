' Pairs one WebProjekt with an IsSelected flag that notifies only on a real change.
' ProjekteLöschenViewModel builds these wrappers in SetProjekte and later collects the Model of
' each selected, visible one into its delete list.
Imports Common.VB.Classes

Namespace ViewModels

    ''' <summary>
    ''' State holder of one projekt during datasync user selection
    ''' </summary>
    Public Class ProjektAuswahlViewModel
        Inherits PropertyChangedBase

#Region "Public Properties"

        Public Const IsSelectedPropertyName As String = "IsSelected"

        Private _IsSelected As Boolean = False

        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                If value <> IsSelected Then
                    _IsSelected = value
                    OnPropertyChanged(IsSelectedPropertyName)
                End If
            End Set
        End Property


        Private _Model As EvdaVel.Shared.Models.WebProjekt

        ''' <summary>
        ''' The setter raises no PropertyChanged, so views bound to Model do not refresh when it is
        ''' reassigned.
        ''' </summary>
        Public Property Model As EvdaVel.Shared.Models.WebProjekt
            Get
                Return _Model
            End Get
            Set(value As EvdaVel.Shared.Models.WebProjekt)
                _Model = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New(pModel As EvdaVel.Shared.Models.WebProjekt)
            _Model = pModel
        End Sub

#End Region

    End Class

End Namespace
