' Bindable model of one text entry holding RTF text, a status, a type, a search term and a
' project-specific flag. Each setter except IstNeu's compares the new value with the stored one
' and raises PropertyChanged only on a real change; IstNeu raises nothing. SuchbegriffAnzeige is
' derived from Suchbegriff and Projektspezifisch, so the setters of both also announce it.
Imports System.ComponentModel


Public Class RTFText
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Public Property IstNeu As Boolean
    Private _Projektspezifisch As Boolean
    Public Property Projektspezifisch() As Boolean
        Get
            Return _Projektspezifisch
        End Get
        Set(ByVal value As Boolean)
            If Not value = _Projektspezifisch Then
                _Projektspezifisch = value
                OnPropertyChanged("Projektspezifisch")
                OnPropertyChanged("SuchbegriffAnzeige")
            End If
        End Set
    End Property
    Private _RTFText As String
    Public Property RTFText As String
        Get
            Return _RTFText
        End Get
        Set(value As String)
            ' String.Equals accepts Nothing but treats Nothing and an empty string as different,
            ' so switching between them raises the event.
            If Not String.Equals(value, _RTFText) Then
                _RTFText = value
                OnPropertyChanged("RTFText")
            End If
        End Set
    End Property

    Private _Status As String
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If Not String.Equals(value, _Status) Then
                _Status = value
                OnPropertyChanged("Status")
            End If
        End Set
    End Property

    Private _Suchbegriff As String
    Public Property Suchbegriff As String
        Get
            Return _Suchbegriff
        End Get
        Set(value As String)
            If Not String.Equals(value, _Suchbegriff) Then
                _Suchbegriff = value
                OnPropertyChanged("Suchbegriff")
                OnPropertyChanged("SuchbegriffAnzeige")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Puts the placeholder in place of a missing or empty term and marks project-specific entries
    ''' with a leading asterisk. An empty term with the flag set shows '*[Leerer Suchbegr.]'; 'Abc'
    ''' without the flag shows 'Abc'.
    ''' </summary>
    Public ReadOnly Property SuchbegriffAnzeige As String
        Get
            Dim strRet As String = Suchbegriff

            If String.IsNullOrEmpty(strRet) Then strRet = GlobalConsts.Empty_SearchTerm
            If Projektspezifisch Then strRet = "*" & strRet

            Return strRet
        End Get
    End Property

    Private _Typ As String
    Public Property Typ As String
        Get
            Return _Typ
        End Get
        Set(value As String)
            If Not String.Equals(value, _Typ) Then
                _Typ = value
                OnPropertyChanged("Typ")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Notifies every subscriber synchronously; with no subscribers nothing happens.
    ''' </summary>
    Private Sub OnPropertyChanged(ByVal pstrPropertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(pstrPropertyName))
    End Sub


End Class
