' Bindable row used when copying projects. Each setter first stores the value in its private field
' and then calls OnPropertyChanged, inherited from PropertyChangedBase, with the property's name,
' so bound views refresh. The notification is raised even when the new value equals the old one.
' No property depends on another, so the setters may be called in any order.
Imports Common.VB.Classes

Namespace DataObjects
    Public Class DataObjectProjektKopieren
        Inherits PropertyChangedBase

        Private _IsSelected As Boolean
        Private _PrjNr As String
        Private _Reparatur As Boolean
        Private _StdPrj As Boolean
        Private _StdPrjIndex As Integer
        Private _Suchbegriff As String

        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set
                ' The field is assigned before OnPropertyChanged, so a handler that reads
                ' IsSelected during the notification already sees the new value.
                _IsSelected = Value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set
                _PrjNr = Value
                ' The string passed here must match the property name exactly; with a misspelt
                ' name, bound views would not refresh and no error would be raised.
                OnPropertyChanged("PrjNr")
            End Set
        End Property

        Public Property Reparatur As Boolean
            Get
                Return _Reparatur
            End Get
            Set
                _Reparatur = Value
                OnPropertyChanged("Reparatur")
            End Set
        End Property

        Public Property StdPrj As Boolean
            Get
                Return _StdPrj
            End Get
            Set
                _StdPrj = Value
                OnPropertyChanged("StdPrj")
            End Set
        End Property

        Public Property StdPrjIndex As Integer
            Get
                Return _StdPrjIndex
            End Get
            Set
                _StdPrjIndex = Value
                OnPropertyChanged("StdPrjIndex")
            End Set
        End Property

        ''' <summary>
        ''' beinhaltet das Suchwort welches im Projekt gefunden wurde
        ''' </summary>
        ''' <returns></returns>
        Public Property Suchbegriff As String
            Get
                Return _Suchbegriff
            End Get
            Set
                _Suchbegriff = Value
                OnPropertyChanged("Suchbegriff")
            End Set
        End Property
    End Class
End Namespace
