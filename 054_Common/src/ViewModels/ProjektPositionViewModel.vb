' Wraps one ProjektPosition for a selectable list, holding a selection flag and exposing whether
' the position type allows selection. Setting Model moves the PropertyChanged subscription from
' the old model to the new one and announces a change of all properties. A later PosArt change on
' the model is passed on as a CanBeSelected change.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace ViewModels
Public Class ProjektPositionViewModel
    Inherits PropertyChangedBase

    '################################################################################

    Public Const CanBeSelectedPropertyName As String = "CanBeSelected"
    ''' <summary>
    ''' These are the names passed to OnPropertyChanged, so handlers can compare e.PropertyName
    ''' against them.
    ''' </summary>
    Public Const IsSelectedPropertyName As String = "IsSelected"
    Public Const ModelPropertyName As String = "Model"

    Private _IsSelected As Boolean
    Private _Model As ProjektPosition

    '################################################################################
    Public ReadOnly Property CanBeSelected As Boolean
        Get
            ' Only position types L, M and A are selectable; all other PosArt values return False.
            Return Me.Model.PosArt = "L" Or Me.Model.PosArt = "M" Or Me.Model.PosArt = "A"
        End Get
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            ' Raising only on a real change is what ends the re-entrant single-selection loop in
            ' the list view model.
            If value <> _IsSelected Then
                _IsSelected = value
                OnPropertyChanged(IsSelectedPropertyName)
            End If
        End Set
    End Property

    Public Property Model As ProjektPosition
        Get
            Return _Model
        End Get
        Set(value As ProjektPosition)
            ' Unsubscribing from the previous model first keeps a replaced model from raising
            ' events into this view model.
            If _Model IsNot Nothing Then RemoveHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
            _Model = value
            If _Model IsNot Nothing Then AddHandler _Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
            ' An empty property name signals that all properties changed, so bindings re-read
            ' CanBeSelected and IsSelected as well.
            OnPropertyChanged("")
        End Set
    End Property

    '################################################################################
    Private Sub Evt_Model_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            ' Only a PosArt change is passed on; other model changes raise nothing here.
            Case "PosArt"
                ' bei Änderung der Position-Art muss Can-Be-Selected neue überprüft werden
                OnPropertyChanged(CanBeSelectedPropertyName)
        End Select
    End Sub

    '################################################################################
    Public Sub New(pModel As ProjektPosition)
        ' Assigning through the property attaches the model handler from construction on.
        ' CanBeSelected requires a non-Nothing model.
        Me.Model = pModel
    End Sub

End Class
End Namespace
