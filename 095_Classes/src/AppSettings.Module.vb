' Holds settings shared by the whole process. At startup they are filled from the command-line
' arguments, the connection values are copied into DataAccess, and the loaded companies are stored
' in Firmen.
Imports Common.VB.Classes


Public Module AppSettings

    Public Property FirmenNr As Integer

    Public Property DBType As DataAccess.EnumDBType

    Public Property SQLServer As String
    Public Property SQLUser As String
    Public Property SQLPassword As String

    Public Property VelvelorPathServer As String
    Public Property ArtikelPath As String
    Public Property ArtikelPathStandard As String

    Public Property Firmen As Classes.DataClasses.Velvelor_Firma()

    ''' <summary>
    ''' 1 = Zeugnis, 2 = Projektabrechnung
    ''' </summary>
    Public Property ModulSelect As Integer

    Public Property DemoModus As Boolean?

End Module
