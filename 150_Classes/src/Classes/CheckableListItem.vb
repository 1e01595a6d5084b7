' A checkbox-style wrapper that pairs one data object with a checked flag and a display text, for
' lists where items are ticked individually. The text comes from a selector function fixed at
' construction, and checking or unchecking raises a change notification through the
' PropertyChangedBase base class.
Imports Common.VB.Classes

Namespace Classes
Public Class CheckableListItem(Of T)
    Inherits PropertyChangedBase

#Region "Fields"

    Private ReadOnly _DataObject As T
    Private ReadOnly _DisplayMemberSelector As Func(Of T, String)
    Private _IsChecked As Boolean

#End Region 'Fields

#Region "Constructors"

    Public Sub New(pDataObject As T)
        _DataObject = pDataObject
        ' The default selector uses the object's ToString and returns Nothing for a Nothing data
        ' object, so DisplayMember never throws on an empty item.
        _DisplayMemberSelector = Function(dataObject As T)
                                     If dataObject Is Nothing Then Return Nothing
                                     Return dataObject.ToString()
                                 End Function
    End Sub

    Public Sub New(pDataObject As T, pDisplayMemberSelector As Func(Of T, String))
        _DataObject = pDataObject
        ' The given selector is stored as is; with a Nothing selector, reading DisplayMember
        ' fails.
        _DisplayMemberSelector = pDisplayMemberSelector
    End Sub

#End Region 'Constructors

#Region "Properties"

    Public Property IsChecked As Boolean
        Get
            Return _IsChecked
        End Get
        Set(value As Boolean)
            ' Setting the same value again returns early, so bound views see no redundant change
            ' notification.
            If value = _IsChecked Then
                Return
            End If

            _IsChecked = value
            OnPropertyChanged(NameOf(IsChecked))
        End Set
    End Property

    Public ReadOnly Property DataObject As T
        Get
            Return _DataObject
        End Get
    End Property

    Public ReadOnly Property DisplayMember As String
        Get
            ' Evaluated on every read rather than cached, so it reflects the data object's current
            ' state.
            Return _DisplayMemberSelector(DataObject)
        End Get
    End Property

#End Region 'Properties

End Class 'CheckableListItem
End Namespace
