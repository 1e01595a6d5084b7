Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows
Imports Common.VB.Classes
Imports Classes

Namespace ViewModels
Public Class MainWindowViewModel
    Inherits PropertyChangedBase

#Region "Public Properties"
    ''' <summary>
    ''' Gets the value of the property.
    ''' </summary>
    Public Const BenutzerIstSupervisorPropertyName As String = "BenutzerIstSupervisor"
    ''' <summary>
    ''' True only when BenutzerNr equals 999.
    ''' </summary>
    Public ReadOnly Property BenutzerIstSupervisor As Boolean
        Get
            Return BenutzerNr = 999
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the value of the property.
    ''' Setting the value also raises OnPropertyChanged if the
    ''' value has changed.
    ''' </summary>
    Public Const BenutzerNrPropertyName As String = "BenutzerNr"
    Private _BenutzerNr As Integer = 0
    Public Property BenutzerNr As Integer
        Get
            Return _BenutzerNr
        End Get
        Set(ByVal value As Integer)
            If value <> _BenutzerNr Then
                _BenutzerNr = value
                OnPropertyChanged(BenutzerNrPropertyName)
                ' BenutzerIstSupervisor depends on BenutzerNr, so bindings to it are notified here
                ' too.
                OnPropertyChanged(BenutzerIstSupervisorPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the property.
    ''' </summary>
    Private _DA As DataAccess
    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the value of the property.
    ''' Setting the value also raises OnPropertyChanged if the
    ''' value has changed.
    ''' </summary>
    Public Const FirmenNrPropertyName As String = "FirmenNr"
    ''' <summary>
    ''' There is no backing field. The value lives in _DA.FirmenNr, and so do the SQL server, user
    ''' and password values.
    ''' </summary>
    Public Property FirmenNr As Integer
        Get
            Return _DA.FirmenNr
        End Get
        Set(ByVal value As Integer)
            If (value <> _DA.FirmenNr) Then
                _DA.FirmenNr = value
                OnPropertyChanged(FirmenNrPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the value of the property.
    ''' Setting the value also raises OnPropertyChanged if the
    ''' value has changed.
    ''' </summary>
    Public Const IsBusyPropertyName As String = "IsBusy"
    Private _IsBusy As Boolean = False
    Public Property IsBusy As Boolean
        Get
            Return _IsBusy
        End Get
        Set(ByVal value As Boolean)
            If value <> _IsBusy Then
                _IsBusy = value
                OnPropertyChanged(IsBusyPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the property.
    ''' </summary>
    Private _ProgressVM As New ProgressViewModel
    Public ReadOnly Property ProgressVM As ProgressViewModel
        Get
            Return _ProgressVM
        End Get
    End Property

    ''' <summary>
    ''' Gets/Sets the value of the property.
    ''' Setting the value also raises OnPropertyChanged if the
    ''' value has changed.
    ''' </summary>
    Public Const SQLPasswordPropertyName As String = "SQLPassword"
    Public Property SQLPassword As String
        Get
            Return _DA.Password
        End Get
        Set(ByVal value As String)
            ' The shared String.Equals also handles Nothing on either side, so no null check is
            ' needed.
            If Not String.Equals(value, _DA.Password) Then
                _DA.Password = value
                OnPropertyChanged(SQLPasswordPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the value of the property.
    ''' Setting the value also raises OnPropertyChanged if the
    ''' value has changed.
    ''' </summary>
    Public Const SQLServerPropertyName As String = "SQLServer"
    Public Property SQLServer As String
        Get
            Return _DA.Server
        End Get
        Set(ByVal value As String)
            If Not String.Equals(value, _DA.Server) Then
                _DA.Server = value
                OnPropertyChanged(SQLServerPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the value of the property.
    ''' Setting the value also raises OnPropertyChanged if the
    ''' value has changed.
    ''' </summary>
    Public Const SQLUserPropertyName As String = "SQLUser"
    Public Property SQLUser As String
        Get
            Return _DA.User
        End Get
        Set(ByVal value As String)
            If Not String.Equals(value, _DA.User) Then
                _DA.User = value
                OnPropertyChanged(SQLUserPropertyName)
            End If
        End Set
    End Property

#End Region

#Region "Sub-ViewModels"
#End Region

#Region "Command-Properties"
#End Region

#Region "Methods"
    Public Sub New()
        ' _DA must exist before any setter runs, because FirmenNr and the SQL properties store
        ' their values in it. The object initializer in ViewModelLocator runs after this
        ' constructor.
        _DA = New DataAccess
        _DA.DBType = DataAccess.EnumDBType.SQL
    End Sub

#End Region

End Class
Public Class ViewModelLocator
    ''' <summary>
    ''' The instance is created on first access and filled with fixed values. After that every read
    ''' returns the same object.
    ''' </summary>
    Private Shared _MainWindowViewModel As MainWindowViewModel = Nothing
    Public Shared ReadOnly Property MainWindowViewModel() As MainWindowViewModel
        Get
            If IsNothing(_MainWindowViewModel) Then
                _MainWindowViewModel = New MainWindowViewModel() With {
                    .FirmenNr = 1,
                    .SQLServer = ".\codex",
                    .SQLUser = "sa",
                    .BenutzerNr = 999
                }
                With _MainWindowViewModel.ProgressVM
                    .StepsCount = 100
                    ' Gives a fixed 30 of 100 progress state. The second message repeats these
                    ' numbers as text.
                    .CurrentStep = 30
                    .ProgressMsg1 = "Bearbeite Dokumente..."
                    .ProgressMsg2 = "Bearbeite Dokument 30 von 100 (06611980-7522-4861-b449-176adad162fb.pdf)"
                End With
            End If
            Return _MainWindowViewModel
        End Get
    End Property
End Class
End Namespace

Class Application

    ' Verwenden Sie die Ereignisse Startup, Exit, DispatcherUnhandledException, SessionEnding und Activated in dieser Datei,
    ' um Anwendungsereignisse zu steuern.

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        Try
            If GetAppSettings(e.Args) Then
            Else
                Me.Shutdown()
            End If
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Me.Shutdown()
        End Try

    End Sub

    Private Function GetAppSettings(ByVal parrCmdLineArgs As String()) As Boolean

        ' Keys match regardless of case, so "firmennr=5" is read as FirmenNr.
        Dim dictAppArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        For i As Integer = 0 To parrCmdLineArgs.Length() - 1
            Dim arg As String = parrCmdLineArgs(i)
            ' Only the first "=" splits, so "SQLPasswort=a=b" gives the value "a=b". An argument
            ' without "=" becomes a key with an empty value.
            Dim indexEquals As Integer = arg.IndexOf("=")
            Dim argKey As String = If(indexEquals < 0, arg, arg.Substring(0, indexEquals))
            Dim argValue As String = If(indexEquals < 0, "", arg.Substring(indexEquals + 1))

            ' Add throws on a repeated key, and keys ignore case, so "FirmenNr=1 firmennr=2" ends
            ' up in the catch in Evt_Application_Startup, which shows the error and shuts down.
            dictAppArgs.Add(argKey, argValue)
        Next

        Dim strFirmennummer = ""
        dictAppArgs.TryGetValue("FirmenNr", strFirmennummer)
        ' TryGetValue leaves Nothing when the key is absent, and TryParse then writes 0. A missing
        ' or non-numeric FirmenNr therefore becomes 0. BenutzerNr below works the same way.
        Integer.TryParse(strFirmennummer, AppSettings.FirmenNr)

        ' An absent key sets the setting to Nothing. The password key is spelled "SQLPasswort".
        dictAppArgs.TryGetValue("SQLServer", AppSettings.SQLServer)
        dictAppArgs.TryGetValue("SQLUser", AppSettings.SQLUser)
        dictAppArgs.TryGetValue("SQLPasswort", AppSettings.SQLPasswort)

        Dim strBenutzerNr = ""
        dictAppArgs.TryGetValue("BenutzerNr", strBenutzerNr)
        Integer.TryParse(strBenutzerNr, AppSettings.BenutzerNr)
        dictAppArgs.TryGetValue("StartAktion", AppSettings.StartAktion)

        Dim strVelvelorServerPath As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "VelveLor", False)
        If String.IsNullOrEmpty(strVelvelorServerPath) Then
            ' Returning False makes the startup handler call Shutdown.
            MessageBox.Show("Der Velvelor-Pfad wurde nicht in der Registry gefunden.", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        Else
            ' The trailing backslash is trimmed so the appended "\calsavex.ini" has a single
            ' separator, e.g. "X:\Velvelor\" becomes "X:\Velvelor\calsavex.ini".
            AppSettings.VelvelorServerPath = strVelvelorServerPath.TrimEnd("\"c)

            Dim strDokuPath As String = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", AppSettings.VelvelorServerPath & "\calsavex.ini")
            ' An empty or missing ini entry falls back to the "Dokumente" folder under the Velvelor
            ' path.
            AppSettings.VelvelorDokuPath = If(Not String.IsNullOrEmpty(strDokuPath),
                                                strDokuPath.TrimEnd("\"c),
                                                AppSettings.VelvelorServerPath & "\Dokumente")
            Return True
        End If

    End Function

End Class
