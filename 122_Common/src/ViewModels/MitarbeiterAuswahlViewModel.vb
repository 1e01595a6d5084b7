' Wraps one Mitarbeiter entity with selection state. Changing IsSelected raises its own
' notification and then sets HasSelectionChanged. Nothing in this class resets
' HasSelectionChanged, so it stays True after any toggle, even if the user toggles back to the
' starting value. Model is set by the constructor, and Tag holds arbitrary extra data.
Imports Common.VB.Classes

Namespace ViewModels

    ''' <summary>
    ''' State holder of one mitarbeiter during datasync user selection
    ''' </summary>
    Public Class MitarbeiterAuswahlViewModel
        Inherits PropertyChangedBase

#Region "Properties"

        Public Const HasSelectionChangedPropertyName As String = "HasSelectionChanged"

        Private _HasSelectionChanged As Boolean

        ''' <summary>
        ''' Once True, this class never sets it back to False. For example, False → True → False on
        ''' IsSelected still leaves this flag True.
        ''' </summary>
        Public Property HasSelectionChanged As Boolean
            Get
                Return _HasSelectionChanged
            End Get
            Set(ByVal value As Boolean)
                If value <> HasSelectionChanged Then
                    _HasSelectionChanged = value
                    OnPropertyChanged(HasSelectionChangedPropertyName)
                End If
            End Set
        End Property

        Public Const IsSelectedPropertyName As String = "IsSelected"

        Private _IsSelected As Boolean = False

        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                ' Compares with the current value first. Assigning the same value raises nothing
                ' and leaves HasSelectionChanged untouched.
                If value <> IsSelected Then
                    _IsSelected = value
                    OnPropertyChanged(IsSelectedPropertyName)
                    HasSelectionChanged = True
                End If
            End Set
        End Property


        Private _Model As Common.VB.Data.Entities.Mitarbeiter

        ''' <summary>
        ''' The setter raises no PropertyChanged, so anything bound to Model is not told about a
        ''' reassignment.
        ''' </summary>
        Public Property Model As Common.VB.Data.Entities.Mitarbeiter
            Get
                Return _Model
            End Get
            Set(value As Common.VB.Data.Entities.Mitarbeiter)
                _Model = value
            End Set
        End Property

        Public Const TagPropertyName As String = "Tag"

        ''' <summary>
        ''' Starts as a boxed False rather than Nothing.
        ''' </summary>
        Private _Tag As Object = False

        Public Property Tag As Object
            Get
                Return _Tag
            End Get
            Set(ByVal value As Object)
                ' IsNot compares references. Two separately boxed equal values, such as False and
                ' False, count as different, and the assignment raises a notification.
                If value IsNot Tag Then
                    _Tag = value
                    OnPropertyChanged(TagPropertyName)
                End If
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New(pModel As Common.VB.Data.Entities.Mitarbeiter)
            _Model = pModel
        End Sub

#End Region

    End Class

End Namespace
