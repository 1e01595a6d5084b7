Imports Common.VB.Classes
Imports Telerik.Windows.Controls
Imports System.Collections.ObjectModel

Namespace ViewModels

    ''' <summary>
    ''' Allows a user to select a mitarbeiter for configuration
    ''' </summary>
    Public Class GeraetMitarbeiterViewModel
        Inherits PropertyChangedBase

#Region "Properties"

        Private Const MitarbeiterSelectedPropertyName As String = "MitarbeiterSelected"
        Private Const MitarbeiterTypedPropertyName As String = "MitarbeiterTyped"


        ''' <summary>
        ''' Private field for <see cref="MitarbeiterLostFocusCommand"/> property.
        ''' </summary>
        Private _MitarbeiterLostFocusCommand As New DelegateCommand(AddressOf Cmd_MitarbeiterLostFocus)

        ''' <summary>
        ''' Selects the Mitarbeiter without Nummer when the field loses focus without a selection
        ''' </summary>
        Public ReadOnly Property MitarbeiterLostFocusCommand As DelegateCommand
            Get
                Return _MitarbeiterLostFocusCommand
            End Get
        End Property

        ''' <summary>
        ''' Computed on every read and never raises PropertyChanged. Registrierung is set only in
        ''' the constructor, but later changes to its AppCode, DeviceID or DeviceName will not
        ''' refresh a binding. AppCode "A" shows the DeviceID; any other code shows the DeviceName.
        ''' </summary>
        Public ReadOnly Property DeviceDisplayName As String
            Get

                If Registrierung.AppCode = "A" Then
                    DeviceDisplayName = Registrierung.DeviceID
                Else
                    DeviceDisplayName = Registrierung.DeviceName
                End If

                Return DeviceDisplayName

            End Get
        End Property

        ''' <summary>
        ''' Private field for <see cref="Registrierung"/> property.
        ''' </summary>
        Private _Registrierung As DataObjects.Registrierung


        ''' <summary>
        ''' The Element to be configured with an Mitarbeiter
        ''' </summary>
        Public ReadOnly Property Registrierung As DataObjects.Registrierung
            Get
                Return _Registrierung
            End Get
        End Property


        ''' <summary>
        ''' Private field for <see cref="Mitarbeiter"/> property.
        ''' </summary>
        Private _Mitarbeiter As ObservableCollection(Of Common.VB.Data.Entities.Mitarbeiter)

        ''' <summary>
        ''' Get the Mitarbeiter available
        ''' </summary>
        Public ReadOnly Property Mitarbeiter As ObservableCollection(Of Common.VB.Data.Entities.Mitarbeiter)
            Get
                Return _Mitarbeiter
            End Get
        End Property

        Private ReadOnly _MitarbeiterProvider As MitarbeiterProvider

        Public ReadOnly Property MitarbeiterProvider As MitarbeiterProvider
            Get
                Return _MitarbeiterProvider
            End Get
        End Property

        ''' <summary>
        ''' Private field for <see cref="MitarbeiterSelected"/> property.
        ''' </summary>
        Private _MitarbeiterSelected As Common.VB.Data.Entities.Mitarbeiter

        ''' <summary>
        ''' Get or set the MitarbeiterSelected property value.
        ''' </summary>
        ''' <value>
        ''' The value to set, of type <see cref="MitarbeiterSelected"/>.
        ''' </value>
        Public Property MitarbeiterSelected() As Common.VB.Data.Entities.Mitarbeiter
            Get
                Return _MitarbeiterSelected
            End Get
            Set(ByVal value As Common.VB.Data.Entities.Mitarbeiter)
                ' Assigning the current value again does nothing, so MitarbeiterTyped is not
                ' overwritten.
                If Not Equals(value, _MitarbeiterSelected) Then
                    _MitarbeiterSelected = value
                    ' Clearing the selection keeps the typed text. Picking an entry replaces the
                    ' text with its Name1, which raises MitarbeiterTyped before
                    ' MitarbeiterSelected.
                    If Not IsNothing(_MitarbeiterSelected) Then MitarbeiterTyped = _MitarbeiterSelected.Name1
                    OnPropertyChanged(MitarbeiterSelectedPropertyName)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Private field for <see cref="MitarbeiterTyped"/> property.
        ''' </summary>
        Private _MitarbeiterTyped As String
        ''' <summary>
        ''' What has been typed in the selection field
        ''' </summary>
        Public Property MitarbeiterTyped As String
            Get
                Return _MitarbeiterTyped
            End Get
            Set(ByVal value As String)
                ' The comparison is ordinal and case-sensitive. Nothing and "" count as different
                ' values, so a change between them raises a notification.
                If Not String.Equals(value, _MitarbeiterTyped) Then
                    _MitarbeiterTyped = value
                    OnPropertyChanged(MitarbeiterTypedPropertyName)
                End If
            End Set
        End Property


#End Region

#Region "Command Functions"

        Private Sub Cmd_MitarbeiterLostFocus(pObj As Object)
            ' This only fills an empty selection, using the first entry whose Nummer is Nothing or
            ' empty. If there is no such entry, Nothing is assigned and the selection stays empty
            ' without a notification.
            If IsNothing(MitarbeiterSelected) Then MitarbeiterSelected = Mitarbeiter.FirstOrDefault(Function(x) String.IsNullOrEmpty(x.Nummer))
        End Sub

#End Region

#Region "Constructor(s)"


        Public Sub New(pRegistrierung As DataObjects.Registrierung, plisMitarbeiter As List(Of Common.VB.Data.Entities.Mitarbeiter))
            _Registrierung = pRegistrierung
            ' The list is copied, so later changes to plisMitarbeiter are not reflected here.
            ' Passing Nothing throws.
            _Mitarbeiter = New ObservableCollection(Of Common.VB.Data.Entities.Mitarbeiter)(plisMitarbeiter)
            ' The provider gets the observable copy, so it sees the same items as Mitarbeiter.
            _MitarbeiterProvider = New MitarbeiterProvider(Mitarbeiter)
        End Sub

#End Region

    End Class


End Namespace
