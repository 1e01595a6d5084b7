''' <summary>
''' Turns raw name=value arguments into a CmdLineArgs object in two passes. First every argument
''' goes into a case-insensitive dictionary, then each known name is looked up and converted. A name
''' that is absent leaves its property at the default (None, Nothing, False or 0). Unknown names are
''' stored but never read.
''' </summary>
Public Class CmdLineParser
    Function ParseCmdLineArgs(parrCmdLineArgs() As String) As CmdLineArgs
        ' Because keys ignore case, "dbpath" and "DbPath" count as the same name, and giving a
        ' name twice makes Add throw, which ends up in the catch of Main.
        Dim dicArguments As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        For i As Integer = 0 To parrCmdLineArgs.Length - 1
            Dim arg As String = parrCmdLineArgs(i)
            Dim intIndexOfEqualSign As Integer = arg.IndexOf("=")
            ' Only the first '=' splits the argument, so "DbPassword=a=b" gives the value "a=b",
            ' and an argument with no '=' gets an empty value.
            Dim strName As String = If(intIndexOfEqualSign < 0, arg, arg.Substring(0, intIndexOfEqualSign))
            Dim strValue As String = If(intIndexOfEqualSign < 0, "", arg.Substring(intIndexOfEqualSign + 1))
            dicArguments.Add(strName, strValue)
        Next

        Dim objCmdLineArgs As New CmdLineArgs
        Dim strTempValue As String = ""

        If dicArguments.TryGetValue("DbProvider", strTempValue) Then
            Select Case True
                Case String.Equals(strTempValue, NameOf(CmdLineArgs.EnumDbProvider.Sql), StringComparison.OrdinalIgnoreCase)
                    objCmdLineArgs.DbProvider = CmdLineArgs.EnumDbProvider.Sql
                Case String.Equals(strTempValue, NameOf(CmdLineArgs.EnumDbProvider.Jet), StringComparison.OrdinalIgnoreCase)
                    objCmdLineArgs.DbProvider = CmdLineArgs.EnumDbProvider.Jet
                Case Else
                    objCmdLineArgs.DbProvider = CmdLineArgs.EnumDbProvider.None
            End Select
        End If
        If dicArguments.TryGetValue("DbServerName", strTempValue) Then
            objCmdLineArgs.DbServerName = strTempValue
        End If
        If dicArguments.TryGetValue("DbPassword", strTempValue) Then
            objCmdLineArgs.DbPassword = strTempValue
        End If
        If dicArguments.TryGetValue("DbUserName", strTempValue) Then
            objCmdLineArgs.DbUserName = strTempValue
        End If
        If dicArguments.TryGetValue("DbPath", strTempValue) Then
            objCmdLineArgs.DbPath = strTempValue
        End If
        If dicArguments.TryGetValue("WaitForUserKeyStroke", strTempValue) Then
            ' Only the exact value "1" turns waiting on, so "true" or "yes" give False.
            objCmdLineArgs.WaitForUserKeyStroke = strTempValue = "1"
        End If
        If dicArguments.TryGetValue("FirmenNr", strTempValue) Then
            Dim intFirmenNr As Integer = 0
            ' A value that is not an integer leaves FirmenNr at 0, which DatenKorrigieren treats
            ' as every RecordNr of the Firma table.
            If Integer.TryParse(strTempValue, intFirmenNr) Then
                objCmdLineArgs.FirmenNr = intFirmenNr
            End If
        End If

        Return objCmdLineArgs
    End Function

End Class
