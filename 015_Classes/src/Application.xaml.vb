' Starts the program from Name=Value arguments. The arguments go into a case-insensitive
' dictionary, and from there into the shared AppSettings.Instance. DataAccess must be filled
' before UserDBSettings is created from it and before the colour ini is read. MainWindow then runs
' modally. Any exception is shown as a message box, and Shutdown in Finally ends the application
' on both paths.
Imports Common.VB.Classes

''' <summary>
''' Start of the drone survey dialog, as the one of KalkWerteKopieren: Name=Value arguments
''' TelerikTheme, VelvelorPfad, PrjNr, VariantenNr, BenutzerNr, XMLDateiPfad, FirmenNr, DBType=sql|jet,
''' VelvelorDataDir (jet) or SQLServer/SQLUser/SQLPassword (sql), and Menge=IST|SOLL.
''' </summary>
Class Application

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            Dim AppArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            For Each PArg In e.Args
                Dim iPos = PArg.IndexOf("=")
                ' The text is split at the first "=", so a password containing "=" keeps it; an
                ' argument without "=" maps to "".
                AppArgs(If(iPos < 0, PArg, PArg.Substring(0, iPos))) = If(iPos < 0, "", PArg.Substring(iPos + 1))
            Next
            ' A missing argument yields "" rather than an exception, and every later conversion
            ' must cope with "".
            Dim Wert = Function(strName As String) If(AppArgs.ContainsKey(strName), AppArgs(strName), "")
            With AppSettings.Instance
                .TelerikTheme = Wert("TelerikTheme")
                .VelvelorPfad = Wert("VelvelorPfad")
                .PrjNr = Wert("PrjNr")
                ' Val reads the leading number and gives 0 for "", so "3a" becomes 3 and a missing
                ' VariantenNr becomes 0.
                .VariantenNr = CInt(Val(Wert("VariantenNr")))
                .BenutzerNr = CInt(Val(Wert("BenutzerNr")))
                .XMLDateiPfad = Wert("XMLDateiPfad")
                .Menge = Wert("Menge")
                .DataAccess = New DataAccess
                .DataAccess.FirmenNr = CInt(Val(Wert("FirmenNr")))
                ' Only "jet" in any letter case selects JET; anything else, including a missing
                ' DBType, selects SQL.
                .DataAccess.DBType = If(Wert("DBType").ToLower = "jet", DataAccess.EnumDBType.JET, DataAccess.EnumDBType.SQL)
                .DataAccess.DatabasePath = Wert("VelvelorDataDir")
                .DataAccess.Server = Wert("SQLServer")
                .DataAccess.User = Wert("SQLUser")
                .DataAccess.Password = Wert("SQLPassword")
                ' Created only after DataAccess is complete and handed that same instance;
                ' BenutzerNr 7 is passed as the text "7".
                .BenutzerEinstellungen = New UserDBSettings(.DataAccess, "XVELVELOR", .BenutzerNr.ToString)
                .Konfig = New Konfig With {.PositionsFarben = New PositionsFarben}
                ' With VelvelorPfad "C:\V" this reads "C:\V\Daten\Projekt.ini"; an empty
                ' VelvelorPfad leaves the relative path "Daten\Projekt.ini".
                .Konfig.PositionsFarben.ReadFromIni(IO.Path.Combine(.VelvelorPfad, "Daten\Projekt.ini"))
            End With
            Dim mw = New DrohnenAufmass.MainWindow
            mw.ShowDialog()
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Runs after the dialog closes or after an error, so the application never stays open
            ' without a window.
            Shutdown()
        End Try
    End Sub

End Class
