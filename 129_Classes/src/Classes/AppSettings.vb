' Holds process-wide settings in one shared instance. The private constructor allows no other
' instance, so callers read and write these properties through Instance.
Imports Common.VB.Classes

Namespace Classes
    ''' <summary>
    ''' The program's settings from the command line (Application.GetAppSettings), one instance.
    ''' </summary>
    Public Class AppSettings

        ''' <summary>
        ''' Created once when the class is first used. Instance hands back this same object every
        ''' time.
        ''' </summary>
        Private Shared ReadOnly _Instance As New AppSettings

        Public Shared ReadOnly Property Instance As AppSettings
            Get
                Return _Instance
            End Get
        End Property

        Private Sub New()
        End Sub

        Public Property Adresse As String = ""
        Public Property BildPfad As String = ""
        Public Property BenutzerNr As Integer
        Public Property KundenNr As String = ""
        Public Property BaustellenNr As Integer
        Public Property AdressArt As EnumAdressArt
        Public Property DataAccess As DataAccess
        Public Property UserSettings As UserConfigSettings

    End Class
End Namespace
