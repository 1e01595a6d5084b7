Namespace Classes
''' <summary>
''' Daten aus der Version.INI in der Velvelor Restore Datei speichern
''' </summary>
Public Class VersionIniSection
#Region "Properties"
    ''' <summary>
    ''' Exe-Name
    ''' </summary>
    Public Property EXEName As String

    ''' <summary>
    ''' Module number from the section; 0 when the key is missing or not a whole number.
    ''' </summary>
    Public Property ModulNr As Integer

    ''' <summary>
    ''' Name der Sektion
    ''' </summary>
    Public Property SectionName As String

    ''' <summary>
    ''' Aktuelle Version
    ''' </summary>
    Public Property Version As String

    ''' <summary>
    ''' Version Server
    ''' </summary>
    Public Property VersionServer As String

#End Region

End Class
End Namespace
