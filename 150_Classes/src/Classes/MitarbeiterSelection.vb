' Bindable row state for one employee in a selection list, raising PropertyChanged through
' PropertyChangedBase. Most setters store and notify only when the new value differs, using
' String.Equals for text and Object.Equals for flags. IsSelected drives both VM and NM. Each of
' those keeps its text partner, VMContent or NMContent, at "VM" or "NM" when set and at "-" when
' cleared.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Classes

Public Class MitarbeiterSelection
    Inherits PropertyChangedBase

    Private _InfoText As String
    Public Property InfoText As String
        Get
            Return _InfoText
        End Get
        Set(value As String)
            ' String.Equals treats two Nothing values as equal and compares ordinally, so a change
            ' in letter case still counts as a change.
            If Not String.Equals(value, _InfoText) Then
                _InfoText = value
                OnPropertyChanged("InfoText")
            End If
        End Set
    End Property

    Private _IsChanged As Boolean
    Public Property IsChanged As Boolean
        Get
            Return _IsChanged
        End Get
        Set(value As Boolean)
            If Not Object.Equals(value, _IsChanged) Then
                _IsChanged = value
                OnPropertyChanged("IsChanged")
            End If
        End Set
    End Property


    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            If Not Object.Equals(value, _IsSelected) Then
                _IsSelected = value
                OnPropertyChanged("IsSelected")

                ' Assigning through the VM property runs its own setter, which updates VMContent
                ' only if VM actually changes. The explicit notifications here then fire again, so
                ' listeners can see VM and VMContent reported twice.
                Me.VM = value
                OnPropertyChanged("VM")

                Me.NM = value
                OnPropertyChanged("NM")

                ' The text is set from IsSelected directly, so after deselecting it is "-" even
                ' when VM was already False and its setter did nothing.
                Me.VMContent = If(_IsSelected, "VM", "-")
                OnPropertyChanged("VMContent")

                Me.NMContent = If(_IsSelected, "NM", "-")
                OnPropertyChanged("NMContent")

            End If
        End Set
    End Property

    Private _LockStatus As Boolean
    Public Property LockStatus As Boolean
        Get
            Return _LockStatus
        End Get
        Set(value As Boolean)
            If Not Object.Equals(value, _LockStatus) Then
                _LockStatus = value
                OnPropertyChanged("LockStatus")
            End If
        End Set
    End Property

    Private _LohnwerteNaKa As Boolean
    Public Property LohnwerteNaKa As Boolean
        Get
            Return _LohnwerteNaKa
        End Get
        Set(value As Boolean)
            If Not Object.Equals(value, _LohnwerteNaKa) Then
                _LohnwerteNaKa = value
                OnPropertyChanged("LohnwerteNaKa")
            End If
        End Set
    End Property

    Private _Mitarbeiter As Mitarbeiter
    Public Property Mitarbeiter As Mitarbeiter
        Get
            Return _Mitarbeiter
        End Get
        Set(value As Mitarbeiter)
            ' Unlike the other properties, assigning Mitarbeiter raises no PropertyChanged, so
            ' bindings to it are not refreshed when it is replaced.
            _Mitarbeiter = value
        End Set
    End Property

    Private _NM As Boolean
    Public Property NM As Boolean
        Get
            Return _NM
        End Get
        Set(value As Boolean)
            If Not Object.Equals(value, _NM) Then
                _NM = value
                OnPropertyChanged("NM")

                Me.NMContent = If(_NM, "NM", "-")
                OnPropertyChanged("NMContent")

            End If
        End Set
    End Property

    Private _NMContent As String
    Public Property NMContent As String
        Get
            Return _NMContent
        End Get
        Set(value As String)
            If Not String.Equals(value, _NMContent) Then
                _NMContent = value
                OnPropertyChanged("NMContent")
            End If
        End Set
    End Property

    Private _VM As Boolean
    Public Property VM As Boolean
        Get
            Return _VM
        End Get
        Set(value As Boolean)
            If Not Object.Equals(value, _VM) Then
                _VM = value
                OnPropertyChanged("VM")
                Me.VMContent = If(_VM, "VM", "-")
                OnPropertyChanged("VMContent")

            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing rather than "-", and only gets a value once VM or IsSelected changes.
    ''' </summary>
    Private _VMContent As String
    Public Property VMContent As String
        Get
            Return _VMContent
        End Get
        Set(value As String)
            If Not String.Equals(value, _VMContent) Then
                _VMContent = value
                OnPropertyChanged("VMContent")
            End If
        End Set
    End Property

End Class
End Namespace
