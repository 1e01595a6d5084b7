' Base class for objects that report property changes through INotifyPropertyChanged. Derived
' classes call OnPropertyChanged with a property name; while PropertyChangedEnabled is True, it
' optionally checks the name against the object's properties and then raises PropertyChanged with
' the object as sender. Two switches control this: the public PropertyChangedEnabled field
' suppresses both the check and the event, and PropertyNameVerificationEnabled, on by default,
' controls only the check.
Option Strict On
Option Explicit On

Imports System.Reflection
Imports System.ComponentModel


Namespace Common.Classes


Public Class PropertyChangedBase
    Implements INotifyPropertyChanged


#Region "Variablen"

    ''' ----------------------------------------------------------------------------------------------------
    Public Event PropertyChanged( _
        ByVal sender As Object, _
        ByVal e As PropertyChangedEventArgs _
    ) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' This is a public field, so any caller can turn notifications off. While it is False, changes
    ''' are not reported at all, and listeners are not told about them later.
    ''' </summary>
    Public PropertyChangedEnabled As Boolean = True

    ''' ----------------------------------------------------------------------------------------------------
    Private _PropertyNameVerificationEnabled As Boolean

#End Region

#Region "Constructors"

    ''' ----------------------------------------------------------------------------------------------------
    Public Sub New()
        ' Name verification starts switched on for every instance; derived classes or callers can
        ' switch it off through this property.
        Me.PropertyNameVerificationEnabled = True
    End Sub

#End Region

#Region "Eigenschaften"

    ''' ----------------------------------------------------------------------------------------------------
    Public Property PropertyNameVerificationEnabled() As Boolean
        Get
            Return _PropertyNameVerificationEnabled
        End Get

        Set(ByVal value As Boolean)
            _PropertyNameVerificationEnabled = value
        End Set
    End Property

#End Region
#Region "Methoden"

    ''' ----------------------------------------------------------------------------------------------------
    Protected Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        Dim verifyName As Boolean = Me.PropertyNameVerificationEnabled
        If PropertyChangedEnabled Then
            If verifyName Then VerifyPropertyName(pstrPropertyName)
            ' The name is checked in debug builds when verification is enabled. By
            ' INotifyPropertyChanged convention, Nothing or an empty name tells listeners that all
            ' properties changed.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(pstrPropertyName))
        End If

    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    <System.Diagnostics.Conditional("DEBUG")> _
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub VerifyPropertyName(ByVal pstrPropertyName As String)
        ' check if the property's name is valid on this object.
        If String.IsNullOrEmpty(pstrPropertyName) = False And _
           IsNothing(TypeDescriptor.GetProperties(Me)(pstrPropertyName)) Then

            ' TypeDescriptor.GetProperties works on the runtime type, so properties declared in
            ' derived classes count as valid, and the class named here is the derived class.
            Dim strClassName As String = Me.GetType().Name
            Dim strMessage As String

            strMessage = "OnPropertyChanged(""" & pstrPropertyName & """) wurde in der Klasse """ & strClassName & """ aufgerufen,"
            strMessage &= " aber die Property """ & pstrPropertyName & """ existiert nicht in der Klasse """ & strClassName & """."

        End If

    End Sub

#End Region

End Class


End Namespace
