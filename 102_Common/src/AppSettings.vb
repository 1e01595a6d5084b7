Imports Common.VB.Classes
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.OneNote

''' <summary>
''' Shared, process-wide session state of the add-in. All values live only in memory, except
''' VelvelorPfadServer.
''' </summary>
Public Class AppSettings
    ' minimale Initialisierung um die Datenklassen nutzen zu können
    '   DataAccess mit zugehörigem BenutzerNr und KundenNr
    '   Angabe der Projektnummer und ProjektName
    '   Angabe des aktuell geöffnten OneNote Dateipfades
    '   Angabe eines ggf. zum Quelldokument zugeordneten Notizdokument 
    '           (BMA bei OONDMS, aktuell geöffnetes VelveLor Dokument bei VelveLor)

    Private Shared _AddInDateiPfad As String = ""
    Private Shared _AddInInstance As COMAddIn
    Private Shared _AddInSichtbar As Boolean
    Private Shared _AdressArt As Classes.DataClasses.Adresse.EnumAdressArt
    Private Shared _BenutzerName As String = ""
    Private Shared _BenutzerNr As Integer
    Private Shared _DataAccess As DataAccess
    Private Shared _DokuMan As Dokumentenmanagement.API.IDokumentenmanagement
    Private Shared _KundenNr As String = ""
    Private Shared _Lizenzierung As LIC_Check_Interfaces.ILizenzierung
    Private Shared _NotizDatei As String = ""
    Private Shared _OneNoteApp As IApplication
    Private Shared _ProjektNr As String = ""
    Private Shared _QuellDatei As String = ""
    Private Shared _Reparatur As Boolean
    Private Shared _RibbonUI As IRibbonUI
    Private Shared _VelveLorDokuPfad As String = ""

    ''' <summary>
    ''' Alle bekannten Daten löschen.
    ''' </summary>
    Public Shared Sub Clear()
        ' BenutzerName, BenutzerNr and VelveLorDokuPfad are left unchanged, and AdressArt goes back
        ' to Manuell.
        _AddInDateiPfad = ""
        _AddInInstance = Nothing
        _AdressArt = Classes.DataClasses.Adresse.EnumAdressArt.Manuell
        _DataAccess = Nothing
        _Reparatur = False
        _KundenNr = ""
        _ProjektNr = ""
        _NotizDatei = ""
        _OneNoteApp = Nothing
        _QuellDatei = ""
        _RibbonUI = Nothing
        _AddInSichtbar = False
        _Lizenzierung = Nothing
        _DokuMan = Nothing
    End Sub

    ''' <summary>
    ''' Pfad zum Plugin 
    ''' </summary>
    Public Shared Property AddInDateiPfad As String
        Get
            Return _AddInDateiPfad
        End Get
        Set(value As String)
            _AddInDateiPfad = value
        End Set
    End Property

    Public Shared Property AddInInstance As COMAddIn
        Get
            Return _AddInInstance
        End Get
        Set(value As COMAddIn)
            _AddInInstance = value
        End Set
    End Property

    Public Shared Property AddInSichtbar As Boolean
        Get
            Return _AddInSichtbar
        End Get
        Set(value As Boolean)
            _AddInSichtbar = value
        End Set
    End Property

    Public Shared Property AdressArt As Classes.DataClasses.Adresse.EnumAdressArt
        Get
            Return _AdressArt
        End Get
        Set(value As Classes.DataClasses.Adresse.EnumAdressArt)
            _AdressArt = value
        End Set
    End Property

    ''' <summary>
    ''' BenutzerName d.h. die Emailadresse die gesetzt ist, wenn jemand bei OneNote angemeldet ist.
    ''' </summary>
    Public Shared Property BenutzerName As String
        Get
            Return _BenutzerName
        End Get
        Set(value As String)
            _BenutzerName = value
        End Set
    End Property

    Public Shared Property BenutzerNr As Integer
        Get
            Return _BenutzerNr
        End Get
        Set(value As Integer)
            _BenutzerNr = value
        End Set
    End Property

    Public Shared Property DataAccess As DataAccess
        Get
            Return _DataAccess
        End Get
        Set(value As DataAccess)
            _DataAccess = value
        End Set
    End Property

    Public Shared Property DokuMan As Dokumentenmanagement.API.IDokumentenmanagement
        Get
            Return _DokuMan
        End Get
        Set(value As Dokumentenmanagement.API.IDokumentenmanagement)
            _DokuMan = value
        End Set
    End Property

    Public Shared Property KundenNr As String
        Get
            Return _KundenNr
        End Get
        Set(value As String)
            _KundenNr = value
        End Set
    End Property

    Public Shared Property Lizenzierung As LIC_Check_Interfaces.ILizenzierung
        Get
            Return _Lizenzierung
        End Get
        Set(value As LIC_Check_Interfaces.ILizenzierung)
            _Lizenzierung = value
        End Set
    End Property

    Public Shared Property NotizDatei As String
        Get
            Return _NotizDatei
        End Get
        Set(value As String)
            _NotizDatei = value
        End Set
    End Property

    ''' <summary>
    ''' Programmierte OneNote Instanz. 
    ''' IMMER dieselbe nutzen. 
    ''' </summary>
    Public Shared Property OneNoteApp As IApplication
        Get
            Return _OneNoteApp
        End Get
        Set(value As IApplication)
            _OneNoteApp = value
        End Set
    End Property

    ''' <summary>
    ''' WindowHandle auf das OneNotefenster (CurrentWindow) 
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property OneNoteWin32Window As System.Windows.Forms.IWin32Window
        Get
            ' A new wrapper is created on every read. It holds IntPtr.Zero when no OneNote window
            ' handle could be read.
            Dim retVal As System.Windows.Forms.IWin32Window = New Win32WindowWrapper(OneNoteWindowHandle)

            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' WindowHandle auf das OneNotefenster (CurrentWindow) 
    ''' </summary>
    ''' <returns></returns>
    Public Shared ReadOnly Property OneNoteWindowHandle As IntPtr
        Get
            ' Stays IntPtr.Zero when OneNoteApp is Nothing or the COM call fails. Errors are
            ' swallowed, so callers never get an exception here.
            Dim retVal = New IntPtr()

            Try
                If Not IsNothing(OneNoteApp) Then
                    retVal = OneNoteApp.Windows.CurrentWindow.WindowHandle
                End If
            Catch ex As Exception

            End Try

            Return retVal
        End Get
    End Property

    Public Shared Property ProjektNr As String
        Get
            Return _ProjektNr
        End Get
        Set(value As String)
            _ProjektNr = value
        End Set
    End Property

    ''' <summary>
    ''' Das in OneNote geöffnete Dokument
    ''' (muss nicht immer ein OneNote Dokument sein, es kann auch ein beliebiges anderes Dokument bei OONDMS sein)
    ''' </summary>
    Public Shared Property QuellDatei As String
        Get
            Return _QuellDatei
        End Get
        Set(value As String)
            _QuellDatei = value
        End Set
    End Property

    Public Shared Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            _Reparatur = value
        End Set
    End Property

    Public Shared Property RibbonUI As IRibbonUI
        Get
            Return _RibbonUI
        End Get
        Set(value As IRibbonUI)
            _RibbonUI = value
        End Set
    End Property

    Public Shared Property VelvelorPfadServer As String
        Get
            Return My.Settings.VelvelorPfadServer
        End Get
        Set(value As String)
            ' Stored in the user settings and saved at once, so the value survives a restart and
            ' Clear does not reset it.
            My.Settings.VelvelorPfadServer = value
            My.Settings.Save()
        End Set
    End Property

    Public Shared Property VelveLorDokuPfad As String
        Get
            Return _VelveLorDokuPfad
        End Get
        Set(value As String)
            _VelveLorDokuPfad = value
        End Set
    End Property
End Class
