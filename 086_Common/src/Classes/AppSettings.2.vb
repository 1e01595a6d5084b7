Namespace Classes
''' <summary>
''' Beinhaltet Konfigurationsvariablen aus der setup.ini Datei, sofern diese gefüllt sind
''' </summary>
Public Class AppSettings

    ''' <summary>
    ''' Only Fertig is checked by the start screen. After the path step, Fertig closes the start
    ''' screen and any other value shows it again.
    ''' </summary>
    Public Enum EnumSetupStatus
        Start
        StorageWählen
        SecurityDataWählen
        Fertig
    End Enum

    ''' <summary>
    ''' Update hides the local-work and SQL Server options and locks the product check boxes. The
    ''' other two modes leave them editable.
    ''' </summary>
    Public Enum EnumInstallModus
        InstallOder
        InstallUndUpdate
        Update
    End Enum


    Public Shared Property Status As EnumSetupStatus
    Public Shared Property Abgebrochen As Boolean
    Public Shared Property AktuellesJahr As Integer
    Public Shared Property InstallationsModus As EnumInstallModus
    Public Shared Property DatenbanksystemVelvelor As String


#Region "Produkte"

    ''' <summary>
    ''' Liste mit den Mindestinformationen über den Produktcode und Installationsart von Produkten, 
    ''' die mit dem Setup installiert werden sollen
    ''' </summary>
    ''' <remarks>
    ''' es werden nur Produkte aufgeführt, die mit dem Setup installiert werden sollen,
    ''' wird nichts angegeben, wird das Produkt auch nicht installiert (Also fixes Feld für alle Produkte)
    ''' </remarks>
    Public Shared Property InstalliertePackages As List(Of Classes.AppPackageInfo)

    ''' <summary>
    ''' Read to pre-check the product boxes, then replaced by the start button with only the checked
    ''' products. Entries already present are carried over as they are.
    ''' </summary>
    Public Shared Property ProgrammeInstallieren As List(Of Classes.ProgramInfo)

#End Region

#Region "Konfigurationswerte"

    Public Shared Property ProgrammDatenSichern As Boolean
    Public Shared Property BackupVerzeichnisID As Integer
    Public Shared Property BackupDienstaktion As String
    Public Shared Property ParameterDateiKopieren As Boolean
    Public Shared Property LokalArbeiten As Boolean
    Public Shared Property SqlServerInstallieren As Boolean

#End Region

#Region "Licensing"

    Public Shared Property VelvelorPfad As String
    Public Shared Property VelvelorProgrammverzeichnis As String
    Public Shared Property BasisVerzeichnis As String
    Public Shared Property BasisVerzeichnisServer As String
    Public Shared Property InstallationsVerzeichnis As String
    Public Shared Property DatenVerzeichnis As String 'bei Einzelplatzinstallation wird es auf Basisverzeichnis gesetzt
    Public Shared Property DatenVerzeichnisID As Integer
    Public Shared Property DatenVerzeichnisServer As String 'bei Einzelplatzinstallation wird es auf Basisverzeichnis_Server gesetzt
#End Region

End Class
End Namespace
