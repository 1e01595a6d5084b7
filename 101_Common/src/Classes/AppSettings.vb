' Holds the application-wide settings as one lazily created instance; the private constructor
' leaves Instance as the only way to get it, and startup code fills its properties.
Namespace Classes
Public Class AppSettings

#Region " Properties "

    Public Property BenutzerNr As Integer
    Public Property DataAccess As Common.VB.Classes.DataAccess
    Public Property VelvelorPathServer As String

    Public ReadOnly Property BetaBildEditor As Boolean
        Get
            ' Reads the INI file on every access, and only the exact text "1" gives True, so the
            ' empty default gives False.
            Return String.Equals(Common.VB.Classes.IniFileHelper.ReadFromIni("Beta", "BildEditor", "", VelvelorPathServer + "\calsavex.ini"), "1")
        End Get
    End Property

#End Region

#Region " Singleton / Konstruktor "

    Private Shared _Instance As AppSettings

    Public Shared ReadOnly Property Instance As AppSettings
        Get
            If IsNothing(_Instance) Then _Instance = New AppSettings
            Return _Instance
        End Get
    End Property

    Private Sub New()
    End Sub

#End Region

End Class
End Namespace
