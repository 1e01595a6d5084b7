' Starts the application. Main fills one shared configuration object from the server path and an
' INI file in that folder. It then registers either the SQL or the JET database and repository
' classes with Ninject, depending on whether an SQL server name was found. It requires user and
' company numbers on the command line and a passing license check before it resolves and runs the
' main form. Any exception along the way ends in one error dialog.
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Logic
Imports Ninject
Imports Ninject.Parameters

Public Class Program

    ''' <summary>
    ''' Parses arguments of the form key=value, splitting at the first equals sign, so a=b=c gives
    ''' key a and value b=c. An argument without an equals sign becomes a key with an empty value.
    ''' Keys compare case-insensitively, so repeating a key in any casing makes Add throw, and
    ''' Main's handler reports that.
    ''' </summary>
    Private Shared Function GetCmdLineArgs(parrCmdLineArgs As String(), pConfiguration As Logic.Configuration.IConfiguration) As Boolean
        Dim strValue As String = ""
        Dim intValue As Integer = 0
        Dim podictCmdLineArgs As Dictionary(Of String, String) = Nothing

        '
        ' Parameter in ein Dictionary umwandeln
        '
        podictCmdLineArgs = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        For intI As Integer = 0 To parrCmdLineArgs.Length - 1
            Dim strArg As String = parrCmdLineArgs(intI)
            Dim intIndexOfEqual As Integer = strArg.IndexOf("=")
            Dim strKey As String = If(intIndexOfEqual < 0, strArg, strArg.Substring(0, intIndexOfEqual))
            Dim strValue2 As String = If(intIndexOfEqual < 0, "", strArg.Substring(intIndexOfEqual + 1))
            podictCmdLineArgs.Add(strKey, strValue2)
        Next

        With pConfiguration
            '
            '.BenutzerNr  (erforderlich)
            '
            .BenutzerNr = -1
            ' Starting from -1 sends a missing or unparsable value into the negative check, while
            ' 0 is accepted. For example, BenutzerNr=5 FirmenNr=12 sets 5 and 12 and returns True,
            ' and FirmenNr=x leaves -1 and returns False.
            If podictCmdLineArgs.TryGetValue("BenutzerNr", strValue) Then
                If Integer.TryParse(strValue, intValue) Then
                    .BenutzerNr = intValue
                End If
            End If
            If .BenutzerNr < 0 Then
                Return False
            End If

            '
            '.FirmenNr   (erforderlich)
            '
            .FirmenNr = -1
            If podictCmdLineArgs.TryGetValue("FirmenNr", strValue) Then
                If Integer.TryParse(strValue, intValue) Then
                    .FirmenNr = intValue
                End If
            End If
            If .FirmenNr < 0 Then
                Return False
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Runs the external license check against the local license folder and the server data folder,
    ''' using the SQL settings. It then reads the licenses and requires one specific module. Each
    ''' failure returns False so Main exits, and the read error and the missing module each show a
    ''' message here.
    ''' </summary>
    Private Shared Function LizenzPrüfung(pConfiguration As Logic.Configuration.IConfiguration) As Boolean
        Dim strLizenzPfad As String
        Dim oLicense As LIC_Check_Interfaces.ILizenzierung = Nothing

        strLizenzPfad = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Fabrikam\Client\WinLizenzierung"

        If Not Lizenzierung.LizenzPruefung(strLizenzPfad, IO.Path.Combine(pConfiguration.VelvelorPathServer, "Daten"), pConfiguration.SQLServerName, pConfiguration.SQLPassword, pConfiguration.SQLUserName, 100, oLicense) Then
            Return False
        End If

        oLicense.LizenzenEinlesen()

        '
        ' Lizenzinformationen eingelesen
        '
        If Not String.IsNullOrEmpty(oLicense.LastError) Then
            Dim strMessage As String
            strMessage = "Fehler beim Einlesen der Lizenz-Informationen"
            CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", strMessage & vbNewLine & vbNewLine & oLicense.LastError, "Details", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
            Return False
        End If

        '
        ' GoBD-Lizenz überprüfen 
        '
        If Not oLicense.IstModulAktiviert(CType(109, LIC_Check_Interfaces.Modul)) Then
            MessageBox.Show("GoBD ist nicht lizenziert.", "GoBD - Lizenzierung", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function

    <STAThread>
    Public Shared Sub Main(parrCmdLineArgs As String())
        Try
            Dim oKernel As StandardKernel = Nothing

            '
            ' Windows Forms Einstellungen
            '
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)

            '
            ' Dependency Injection einrichten
            '
            oKernel = New StandardKernel()

            ' Singleton scope makes the configuration resolved next the same instance that is
            ' later injected into the repositories and the form. The values assigned below and by
            ' GetCmdLineArgs therefore reach them.
            oKernel.Bind(Of Logic.Configuration.IConfiguration).To(Of Logic.Configuration.Configuration).InSingletonScope()
            Dim oConfiguration = oKernel.Get(Of Logic.Configuration.IConfiguration)()

            Const strBenutzerdatenbank As String = "calsavex.ini"
            ' A missing server path becomes empty, and trailing backslashes are trimmed so exactly
            ' one separator precedes Daten and the INI file name, whether or not the path ended in
            ' a backslash.
            Dim strServerPfad As String = If(oConfiguration.VelvelorPathServer, "").TrimEnd("\"c)
            oConfiguration.DBPath = strServerPfad & "\Daten"
            oConfiguration.SQLServerName = IniFileHelper.ReadFromIni("Version", "SQLServer", "", strServerPfad & "\" & strBenutzerdatenbank)
            oConfiguration.SQLUserName = IniFileHelper.ReadFromIni("Version", "SQLUser", "", strServerPfad & "\" & strBenutzerdatenbank)
            oConfiguration.SQLPassword = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", strServerPfad & "\" & strBenutzerdatenbank)
            ' An empty or missing SQLServer entry selects JET and anything else selects SQL, so
            ' exactly one of the two binding blocks below runs.
            oConfiguration.DBType = If(String.IsNullOrEmpty(oConfiguration.SQLServerName), DataAccess.EnumDBType.JET, DataAccess.EnumDBType.SQL)

            If oConfiguration.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                ' Repositories get a new instance on each resolve, but the database is a
                ' singleton, so all of them share one IDatabase instance.
                oKernel.Bind(Of Database.IDatabase).To(Of Database.SQLDatabase).InSingletonScope()
                oKernel.Bind(Of Repository.Contracts.ICreditNoteRepository).To(Of Repository.CreditNoteSQLRepository)()
                oKernel.Bind(Of Repository.Contracts.ICompanyRepository).To(Of Repository.CompanySQLRepository)()
                oKernel.Bind(Of Repository.Contracts.ICustomerRepository).To(Of Repository.CustomerSQLRepository)()
                oKernel.Bind(Of Repository.Contracts.IInvoiceRepository).To(Of Repository.InvoiceSQLRepository)()
                oKernel.Bind(Of Repository.Contracts.ISupplierRepository).To(Of Repository.SupplierSQLRepository)()
                oKernel.Bind(Of Repository.Contracts.ITaxGroupRepository).To(Of Repository.TaxGroupSQLRepository)()
            End If
            If oConfiguration.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET Then
                oKernel.Bind(Of Database.IDatabase).To(Of Database.JETDatabase).InSingletonScope()
                oKernel.Bind(Of Repository.Contracts.ICreditNoteRepository).To(Of Repository.CreditNoteJETRepository)()
                oKernel.Bind(Of Repository.Contracts.ICompanyRepository).To(Of Repository.CompanyJETRepository)()
                oKernel.Bind(Of Repository.Contracts.ICustomerRepository).To(Of Repository.CustomerJETRepository)()
                oKernel.Bind(Of Repository.Contracts.IInvoiceRepository).To(Of Repository.InvoiceJETRepository)()
                oKernel.Bind(Of Repository.Contracts.ISupplierRepository).To(Of Repository.SupplierJETRepository)()
                oKernel.Bind(Of Repository.Contracts.ITaxGroupRepository).To(Of Repository.TaxGroupJETRepository)()
            End If

            oKernel.Bind(Of UI.Forms.frmMain).To(Of UI.Forms.frmMain)()

            ' This runs after the INI values are read, because the license check that follows
            ' needs the SQL settings. A failure only shows a hint and exits.
            If Not GetCmdLineArgs(parrCmdLineArgs, oConfiguration) Then
                MessageBox.Show("Dieses Programm kann nur von Velvelor aus geöffnet werden.", "GoBD - Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            If Not LizenzPrüfung(oConfiguration) Then
                Return
            End If

            ' Resolving frmMain through the kernel supplies its constructor dependencies from the
            ' bindings above. Run blocks until the form closes.
            Application.Run(oKernel.Get(Of UI.Forms.frmMain)())

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
        End Try
    End Sub

End Class
