''' <summary>
''' Plain holder for a text block's category, search term and text. Its setters store values as
''' given, with no checks and, unlike RTFText, no change notification.
''' </summary>
Public Class Textbaustein
    Private _Kategorie As String
    Public Property Kategorie() As String
        Get
            Return _Kategorie
        End Get
        Set(ByVal value As String)
            _Kategorie = value
        End Set
    End Property
    Private _Suchbegriff As String
    Public Property Suchbegriff() As String
        Get
            Return _Suchbegriff
        End Get
        Set(ByVal value As String)
            _Suchbegriff = value
        End Set
    End Property
    Private _Text As String
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            _Text = value
        End Set
    End Property
End Class
