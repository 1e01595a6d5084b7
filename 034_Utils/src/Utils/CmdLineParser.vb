' Turns the key=value arguments into a CmdLineArgs object, returning Nothing when a required value
' or value combination is missing.
Namespace Utils
''' <summary>
''' Klasse zur Verarbeitung der Befehlszeilen-Parameter.
''' </summary>
Public Class CmdLineParser

#Region " Konstruktor "

    Public Sub New()
    End Sub

#End Region ' Konstruktor

#Region " Eigenschaften "

    Public Shared Function ParseCmdLine(args As String()) As DataClasses.CmdLineArgs
        Dim BenutzerNr As String = String.Empty
        Dim titelEinfuegbar As Boolean = False
        ' Keys match without regard to case, so xmldatei=a.xml fills XmlDatei; a repeated name
        ' makes Add throw.
        Dim dictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        For index As Integer = 0 To args.Length - 1
            Dim argStr As String = args(index)
            ' Splits at the first =, so SqlPassword=a=b yields the value a=b; an argument without
            ' = gets an empty value.
            Dim sepIndex As Integer = argStr.IndexOf("=")
            Dim argName As String = If(sepIndex < 0, argStr, argStr.Substring(0, sepIndex))
            Dim argValue As String = If(sepIndex < 0, String.Empty, argStr.Substring(sepIndex + 1))
            dictionary.Add(argName, argValue)
        Next
        Dim res As New DataClasses.CmdLineArgs
        With res
            ' An absent key leaves the matching value Nothing.
            dictionary.TryGetValue("XmlDatei", .XmlDatei)
            dictionary.TryGetValue("SqlServer", .SqlServer)
            dictionary.TryGetValue("SqlUser", .SqlUser)
            dictionary.TryGetValue("SqlPassword", .SqlPassword)
            dictionary.TryGetValue("DbPath", .DbPath)
            If dictionary.TryGetValue("BenutzerNr", BenutzerNr) Then Integer.TryParse(BenutzerNr, .BenutzerNr)
            ' The BenutzerNr variable is reused here as scratch text; only true or false, in any
            ' case, sets TitelEinfuegbar.
            If dictionary.TryGetValue("TitelEinfuegbar", BenutzerNr) AndAlso Boolean.TryParse(BenutzerNr, titelEinfuegbar) Then
                .TitelEinfuegbar = titelEinfuegbar
            End If

            ' Valid only with XmlDatei, with SqlServer or DbPath, and with SqlUser plus a possibly
            ' empty SqlPassword key whenever SqlServer is set, a non-zero BenutzerNr and a parsed
            ' TitelEinfuegbar.
            If String.IsNullOrEmpty(.XmlDatei) Then Return Nothing
            If String.IsNullOrEmpty(.SqlServer) And String.IsNullOrEmpty(.DbPath) Then Return Nothing
            If String.IsNullOrEmpty(.SqlServer) = False And (String.IsNullOrEmpty(.SqlUser) Or IsNothing(.SqlPassword)) Then Return Nothing
            If .BenutzerNr = 0 Then Return Nothing
            If Not .TitelEinfuegbar.HasValue Then Return Nothing
        End With

        Return res
    End Function

#End Region ' Eigenschaften

End Class
End Namespace
