' Registers one module on one device against the license kept in the database. RegisterModulDevice
' reads the license record through Velvelor_LIC.ReadFromDB and finds the module's ModulLicense. It
' rejects a missing license or an expired trial, then checks the registration table. A device that
' is already registered for the module passes without a new row, while a new device is counted
' against AnzahlLizenzen and then inserted. Every outcome, exceptions included, comes back as a
' RegResult instead of being thrown.
Imports Common.VB.Classes
Imports CommonLIC.Classes

Namespace Classes

    ''' <summary>Ergebnis einer Registrierung: 0 = registriert, &lt; 0 = Fehler.</summary>
    Public Enum EnumRegErrorCode
        OK = 0
        Fehler = -1
        KeineLizenz = -2
        TestVersionAbgelaufen = -3
        KeineFreieLizenz = -4
    End Enum

    Public Class RegResult
        ''' <summary>
        ''' Starts as Fehler, so an early return that sets no other code, such as the failed license
        ''' read, reports Fehler.
        ''' </summary>
        Public Property ErrorCodeEnum As EnumRegErrorCode = EnumRegErrorCode.Fehler
        Public Property Message As String = ""
        Public Property Exception As Exception
    End Class

    ''' <summary>Bindet ein Modul an ein Gerät, wenn die Lizenz (Anzahl bzw. gültige Testversion) es erlaubt.</summary>
    Public Class Registration

        Public Shared Function RegisterModulDevice(pDataAccess As DataAccess, pModulDevice As ModulDevice, pstrSetupCodexPath As String) As RegResult
            Dim objResult As New RegResult
            ' Label used in every message; module 1500 named X gives "1500 (X)".
            Dim strModul As String = pModulDevice.Modul.ModulNr.ToString() & " (" & pModulDevice.Modul.ModulName & ")"
            Try
                Dim objLic As New Velvelor_LIC
                ' ReadFromDB returns False only when the license table does not exist; an empty
                ' table returns True with an empty module list, which then ends at KeineLizenz
                ' below, and read errors throw into the Catch.
                If Not objLic.ReadFromDB(pDataAccess) Then
                    objResult.Message = "Die Lizenz-Informationen konnten nicht gelesen werden."
                    Return objResult
                End If

                ' Only the first entry with the module's number counts; duplicate entries for the
                ' same number are ignored.
                Dim objModulLizenz As ModulLicense = objLic.LicFile.LicInfo.ModulLicenseList.FirstOrDefault(Function(ml) ml.Modul.ModulNr = pModulDevice.Modul.ModulNr)
                ' A module is licensed by a positive count or by a trial date; count 0 with no
                ' date means no license, while a trial date alone is enough even with count 0.
                If IsNothing(objModulLizenz) OrElse (objModulLizenz.AnzahlLizenzen <= 0 AndAlso Not objModulLizenz.TestVersionAblaufDatum.HasValue) Then
                    objResult.ErrorCodeEnum = EnumRegErrorCode.KeineLizenz
                    objResult.Message = "Für das Modul " & strModul & " ist keine Lizenz vorhanden."
                    Return objResult
                End If

                ' Compares dates only, and >= makes the trial expire on its expiry day itself, not
                ' the day after.
                If objModulLizenz.TestVersionAblaufDatum.HasValue AndAlso Date.Now.Date >= objModulLizenz.TestVersionAblaufDatum.Value.Date Then
                    objResult.ErrorCodeEnum = EnumRegErrorCode.TestVersionAbgelaufen
                    objResult.Message = "Die Testversion des Moduls " & strModul & " ist am " &
                        objModulLizenz.TestVersionAblaufDatum.Value.ToString("dd.MM.yyyy") & " abgelaufen."
                    Return objResult
                End If

                Dim strRegTable As String = pDataAccess.GetFullTableName(Velvelor_LIC.DBName, Velvelor_LIC.RegTableName)
                Dim dicParams As New Dictionary(Of String, Object) From {{"ModulNr", pModulDevice.Modul.ModulNr}, {"DeviceID", pModulDevice.Device.DeviceID}}
                ' The lookup matches module and device ID together, so one device can hold rows
                ' for several modules.
                Dim intVorhanden As Integer = DataAccess.CInt(pDataAccess.DBScalar(Velvelor_LIC.DBName,
                    "SELECT COUNT(*) FROM " & strRegTable & " WHERE ModulNr = @ModulNr AND DeviceID = @DeviceID", dicParams))
                ' An existing registration is left as it is and gives OK without a count check, so
                ' repeated calls for one device never use up more licenses.
                If intVorhanden = 0 Then
                    Dim dicCount As New Dictionary(Of String, Object) From {{"ModulNr", pModulDevice.Modul.ModulNr}}
                    ' Counts every device already registered for this module, whatever its ID.
                    Dim intBelegt As Integer = DataAccess.CInt(pDataAccess.DBScalar(Velvelor_LIC.DBName,
                        "SELECT COUNT(*) FROM " & strRegTable & " WHERE ModulNr = @ModulNr", dicCount))
                    ' A trial (no count) allows one device per workplace without a limit on the number of devices.
                    If objModulLizenz.AnzahlLizenzen > 0 AndAlso Not objModulLizenz.TestVersionAblaufDatum.HasValue AndAlso intBelegt >= objModulLizenz.AnzahlLizenzen Then
                        ' Reached only for a counted license without a trial date: AnzahlLizenzen
                        ' 3 with intBelegt 3 is refused, while intBelegt 2 goes on to the insert
                        ' and the new device becomes the third.
                        objResult.ErrorCodeEnum = EnumRegErrorCode.KeineFreieLizenz
                        objResult.Message = "Alle " & objModulLizenz.AnzahlLizenzen.ToString() & " Lizenzen des Moduls " & strModul & " sind bereits vergeben."
                        Return objResult
                    End If
                    ' RegDatum is the local time of this call.
                    Dim dicInsert As New Dictionary(Of String, Object) From {
                        {"ModulNr", pModulDevice.Modul.ModulNr}, {"DeviceName", pModulDevice.Device.DeviceName},
                        {"DeviceID", pModulDevice.Device.DeviceID}, {"RegDatum", Date.Now}}
                    pDataAccess.DBNonQuery(Velvelor_LIC.DBName, "INSERT INTO " & strRegTable &
                        " (ModulNr, DeviceName, DeviceID, RegDatum) VALUES (@ModulNr, @DeviceName, @DeviceID, @RegDatum)", dicInsert)
                End If

                ' OK is set only after every step above passed without a return or an exception.
                objResult.ErrorCodeEnum = EnumRegErrorCode.OK
            Catch ex As Exception
                ' Any exception, from parsing the license line or from the SQL, becomes Fehler,
                ' with the exception kept in the result for the caller.
                objResult.ErrorCodeEnum = EnumRegErrorCode.Fehler
                objResult.Message = "Fehler bei der Registrierung des Moduls " & strModul & "."
                objResult.Exception = ex
            End Try
            Return objResult
        End Function

    End Class

End Namespace
