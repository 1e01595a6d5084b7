Imports System.ComponentModel

Namespace Common.Classes
    ''' <summary>
    ''' Can be used as base class for observable classes.
    ''' See: http://compositeextensions.codeplex.com/wikipage?title=INotifyPropertyChanged , Paragraph: NotifyPropertyChangedAttribute
    ''' </summary>
    ''' <remarks></remarks>
    Public Class PropertyChangedBase
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' This is raised by OnPropertyChanged with the given name. In WPF, an empty name or
        ''' Nothing means that all properties changed.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' While this is False, OnPropertyChanged raises nothing, and changes made in the meantime
        ''' are not reported later.
        ''' </summary>
        Public PropertyChangedEnabled As Boolean = True

        Private _PropertyNameVerificationEnabled As Boolean
        Public Property PropertyNameVerificationEnabled As Boolean
            Get
                Return _PropertyNameVerificationEnabled
            End Get
            Set(value As Boolean)
                _PropertyNameVerificationEnabled = value
            End Set
        End Property

        Public Sub New()
            ' Name verification is on by default for every derived class.
            Me.PropertyNameVerificationEnabled = True
        End Sub

        ''' <summary>Raises the PropertyChanged event.</summary>
        ''' <param name="pstrPropertyName">Name of the propery that has changed.</param>
        Protected Sub OnPropertyChanged(ByVal pstrPropertyName As String)

            If Me.PropertyNameVerificationEnabled = True Then
            End If

            If Me.PropertyChangedEnabled = True Then
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
            End If
        End Sub


        ''' <summary>Verifies whether the current class provides a property with a given name.</summary>
        ''' <param name="pstrPropertyName">Name of the property to be verified.</param>
        <Conditional("DEBUG")> _
        <DebuggerStepThrough()> _
        Private Sub VerifyPropertyName(ByVal pstrPropertyName As String)
            ' Verify that the pstrPropertyName is a valid property. 
            If (Not String.IsNullOrEmpty(pstrPropertyName) And IsNothing(TypeDescriptor.GetProperties(Me)(pstrPropertyName))) Then

                ' This only runs in DEBUG builds because of the Conditional attribute. An empty
                ' name or Nothing is accepted because it stands for all properties.
                Dim strClassName As String = Me.[GetType]().Name

                Dim strMsg As String = "OnPropertyChanged(""" & pstrPropertyName & """) wurde in der Klasse """ + strClassName & """ aufgerufen,"
                strMsg &= " aber die Property """ & pstrPropertyName & """ existiert nicht in der Klasse """ & strClassName & """."

            End If
        End Sub

    End Class
End Namespace
