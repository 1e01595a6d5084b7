' Wrapper around a WLViewModel: the filter, add and delete commands and the two helpers are all
' passed to the wrapped instance. The WLViewModel setter moves Messenger subscriptions to the new
' instance. A CloseMessage sent with WLViewModel.ViewModelId is handled by its Msg_Close method.
' Busy and filter-string property messages are registered with its ViewSource as recipient and
' handled by its Msg_PropertyChanged method. Every command and helper throws if no WLViewModel has
' been set.
Imports ProjektAssistent.DAO
Imports ProjektAssistent.Messages
Imports ProjektAssistent.Classes
Imports GalaSoft.MvvmLight
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports ProjektAssistent.Common.Classes

Namespace ViewModels
Class WLGruppeViewModel
    Inherits Supports.ViewModelBase

#Region "Private Consts"

    Private Const SETTING_ROOTALIAS As String = "RootAlias"

#End Region

#Region "Properties"

    Private _wlVM As WLViewModel

    Public Property WLViewModel As WLViewModel
        Get
            Return Me._wlVM
        End Get
        Set(value As WLViewModel)
            ' Before switching, it removes the CloseMessage registration held by Me for all
            ' tokens, and every registration whose recipient is the old ViewSource.
            If Me._wlVM Is Nothing = False Then

                With Me._wlVM
                    ' Unregister all events I register to
                    Call Messenger.Default.Unregister(Of CloseMessage)(Me)

                    Call Messenger.Default.Unregister(Me._wlVM.ViewSource)
                End With
            End If

            ' An assignment of Nothing is ignored: the previous instance stays and is registered
            ' again below. If none was ever set, the With block throws.
            If value Is Nothing = False Then
                Me._wlVM = value
            End If

            With Me._wlVM
                Call Messenger.Default.Register(Of CloseMessage)(Me, WLViewModel.ViewModelId, AddressOf .Msg_Close)

                ' The recipient is the ViewSource, not Me, so the Unregister call on the old
                ' ViewSource above removes both property-message registrations.
                Call Messenger.Default.Register(Of PropertyChangedMessage(Of Boolean))(Me._wlVM.ViewSource, ViewSourceManager.VIEWSOURCE_IS_BUSY, _
                                                                                       AddressOf .Msg_PropertyChanged)
                Call Messenger.Default.Register(Of PropertyChangedMessage(Of String))(Me._wlVM.ViewSource, ViewSourceManager.VIEWSOURCE_FILTER_STRING, _
                                                                                      AddressOf .Msg_PropertyChanged)

            End With
        End Set

    End Property


#End Region

#Region "Constructor"

    Public Sub New(ByVal pMasterVM As ViewModelBase)
        Me.MasterVM = pMasterVM
    End Sub

#End Region

#Region "User Commands"

    ''' <summary>
    ''' Passes the call to the wrapped view model; this fails if WLViewModel has not been set.
    ''' </summary>
    Public Sub UserCmd_Filter(ByVal pstrCurrentFilter As String, ByVal peFilterOperator As FieldFilterOperator)
        With Me._wlVM
            Call .UserCmd_Filter(pstrCurrentFilter, peFilterOperator)
        End With
    End Sub

    Public Sub UserCmd_AddNewGruppe()
        With Me._wlVM
            Call .UserCmd_AddNewGruppe()
        End With
    End Sub

    Public Sub UserCmd_DeleteGruppe()

        With Me._wlVM
            Call .UserCmd_DeleteGruppe()
        End With
    End Sub

#End Region

#Region "Helper"

    ''' <summary>
    ''' Clears only the wrapped view model's ViewSource; the WLViewModel itself and its CloseMessage
    ''' registration stay in place.
    ''' </summary>
    Public Sub EmptyViewSource()
        Me._wlVM.ViewSource = Nothing
    End Sub

    Public Sub ResetCurrentItem()
        ' Clears the wrapped view model's selection by setting SelectedItem to Nothing.
        Me._wlVM.SelectedItem = Nothing
    End Sub

#End Region

End Class
End Namespace
