' Keeps two license counts together with an application name, code and picture path, and exposes a
' PropertyChanged event that is raised only through sendPropertyChanged. The setters here assign
' without notifying, so raising notifications is left to code in the same assembly or to an
' override.
Namespace DataObjects
Public Class Lizenz
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Friend Overridable Sub sendPropertyChanged(ByVal sProp As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(sProp))
    End Sub

#Region "Eigenschaften"
    Private _LizenzAnzahlNeu As Integer
    Public Property LizenzAnzahlNeu As Integer
        Get
            Return _LizenzAnzahlNeu
        End Get
        Set(value As Integer)
            If value < LizenzAnzahlAlt Then
                _LizenzAnzahlNeu = LizenzAnzahlAlt
            Else
                _LizenzAnzahlNeu = value
            End If
        End Set
    End Property
    Private _LizenzAnzahlAlt As Integer
    Public Property LizenzAnzahlAlt As Integer
        Get
            Return _LizenzAnzahlAlt
        End Get
        Set(value As Integer)
            _LizenzAnzahlAlt = value
        End Set
    End Property
    Private _AppName As String
    Public Property AppName As String
        Get
            Return _AppName
        End Get
        Set(value As String)
            _AppName = value
        End Set
    End Property
    Private _AppCode As String
    Public Property AppCode As String
        Get
            Return _AppCode
        End Get
        Set(value As String)
            _AppCode = value
        End Set
    End Property

    Private _BildPfad As String
    Public Property BildPfad As String
        Get
            Return _BildPfad
        End Get
        Set(value As String)
            _BildPfad = value
        End Set
    End Property

#End Region

End Class
End Namespace
