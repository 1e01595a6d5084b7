''' <summary>
''' Console entry point. It parses the arguments, maps the provider to a DataAccess database type,
''' builds the DataAccess and runs DatenKorrigieren for the given FirmenNr. It returns 0 on success
''' and -1 after printing the formatted error, and can wait for a keystroke before exiting.
''' </summary>
Module Program
    Public Function Main(ByVal parrCmdLineArgs As String()) As Integer
        ' Stays Nothing if parsing throws, and the Finally block then looks at the raw arguments
        ' instead.
        Dim bolWaitForUserKeyStroke As Boolean? = Nothing
        Try
            Console.WriteLine("Codex Daten-Korrektur-Programm")
            Console.WriteLine()

            Dim objCmdLineParser As New CmdLineParser()
            Dim objCmdLineArgs As CmdLineArgs = objCmdLineParser.ParseCmdLineArgs(parrCmdLineArgs)
            bolWaitForUserKeyStroke = objCmdLineArgs.WaitForUserKeyStroke

            Dim enmDbType As DataAccess.EnumDBType
            Select Case objCmdLineArgs.DbProvider
                Case CmdLineArgs.EnumDbProvider.Sql
                    enmDbType = DataAccess.EnumDBType.SQL
                Case CmdLineArgs.EnumDbProvider.Jet
                    enmDbType = DataAccess.EnumDBType.JET
                Case Else
                    ' A missing or unrecognised provider (None) becomes Undefined.
                    enmDbType = DataAccess.EnumDBType.Undefined
            End Select

            Dim objDA As New DataAccess() With {
                .DBType = enmDbType,
                .DatabasePath = objCmdLineArgs.DbPath,
                .Server = objCmdLineArgs.DbServerName,
                .User = objCmdLineArgs.DbUserName,
                .Password = objCmdLineArgs.DbPassword,
                .FirmenNr = objCmdLineArgs.FirmenNr
            }

            Dim obkKorrektur As New DatenKorrektur(objDA)
            obkKorrektur.DatenKorrigieren(objCmdLineArgs.FirmenNr)
            Console.WriteLine("Daten korrigiert")
            Return 0
        Catch ex As Exception
            Console.WriteLine("Fehler:")
            Console.WriteLine(ErrorHelper.GetErrMsg(ex, False))
            Return -1
        Finally
            ' The raw check is exact and case-sensitive. It covers the case where parsing failed,
            ' for example because of a repeated name, but "WaitForUserKeyStroke=1" was still
            ' passed.
            If bolWaitForUserKeyStroke = True OrElse parrCmdLineArgs.Contains("WaitForUserKeyStroke=1") Then
                Console.WriteLine()
                Console.WriteLine("Bitte drücken Sie eine beliebige Taste zum Beenden des Programms")
                Console.ReadKey()
            End If
        End Try
    End Function

End Module
