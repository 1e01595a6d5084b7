' Command-line entry point that converts one LL file to a PDF file, a text file, or both. Main
' first has GetAppSettings parse key=value arguments into the shared AppSettings, then checks that
' the LL file exists. It creates any missing output directories and calls LLFileConverter once per
' requested output, PDF before text. strRunningStep records the current step so the catch can log
' and print which step failed. The exit code is 0 on success and -1 on any failure.
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Classes
Imports System.IO

Module Program

#Region " Main "

  <STAThread>
  Public Function Main(ByVal parrCmdLineArgs() As String) As Integer
    Dim strRunningStep As String = ""
    Try
      strRunningStep = "Einlesen der Kommandozeilenparameter"
      ' GetAppSettings prints its own reason to the console; only a generic message is logged
      ' here.
      If GetAppSettings(parrCmdLineArgs) = False Then
        Logger.WriteEntry("Fehler beim Einlesen der Kommandozeilenparameter", TraceEventType.Error, "")
        Return -1
      End If

      strRunningStep = "Prüfen des LL-Dateipfads " & AppSettings.LLFilePath
      If File.Exists(AppSettings.LLFilePath) = False Then
        Logger.WriteEntry("LL-Dateipfad " & AppSettings.LLFilePath & " nicht gefunden.", TraceEventType.Error, "")
        Console.WriteLine("LL-Dateipfad " & AppSettings.LLFilePath & " nicht gefunden.")
        Return -1
      End If

      strRunningStep = "Erstellen des Ausgabeverzeichnisses"
      Dim strOutputDir As String = ""
      ' GetDirectoryName gives an empty result for a bare file name such as "out.pdf", so nothing
      ' is created and the file lands in the current directory. CreateDirectory also creates
      ' missing parent folders.
      If String.IsNullOrEmpty(AppSettings.PDFFilePath) = False Then
        strOutputDir = Path.GetDirectoryName(AppSettings.PDFFilePath)
        If String.IsNullOrEmpty(strOutputDir) = False AndAlso Directory.Exists(strOutputDir) = False Then
          Directory.CreateDirectory(strOutputDir)
        End If
      End If
      If String.IsNullOrEmpty(AppSettings.TextFilePath) = False Then
        strOutputDir = Path.GetDirectoryName(AppSettings.TextFilePath)
        If String.IsNullOrEmpty(strOutputDir) = False AndAlso Directory.Exists(strOutputDir) = False Then
          Directory.CreateDirectory(strOutputDir)
        End If
      End If

      ' If the PDF conversion throws, control jumps to the catch, so the text file is then not
      ' produced.
      If String.IsNullOrEmpty(AppSettings.PDFFilePath) = False Then
        strRunningStep = "Konvertieren der LL-Datei " & Path.GetFileName(AppSettings.LLFilePath) & " in die PDF-Datei " & Path.GetFileName(AppSettings.PDFFilePath)
        LLFileConverter.ConvertLLToPDFFile(AppSettings.LLFilePath, AppSettings.PDFFilePath, AppSettings.PDFParams)
      End If
      If String.IsNullOrEmpty(AppSettings.TextFilePath) = False Then
        strRunningStep = "Konvertieren der LL-Datei " & Path.GetFileName(AppSettings.LLFilePath) & " in die Text-Datei " & Path.GetFileName(AppSettings.TextFilePath)
        LLFileConverter.ConvertLLToTextFile(AppSettings.LLFilePath, AppSettings.TextFilePath)
      End If

      Return 0

    Catch ex As Exception
      ' Also catches a duplicate argument rejected in GetAppSettings, which is reported as the
      ' parameter-reading step.
      Logger.WriteEntry("Fehler beim " & strRunningStep & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
      Console.WriteLine("Fehler beim " & strRunningStep & vbNewLine & ErrorHelper.GetErrMsg(ex, False))
      Return -1
    End Try
  End Function

#End Region ' Main

#Region " Methods "

  Private Function GetAppSettings(ByVal parrCmdLineArgs() As String) As Boolean
    Dim strValue As String = ""

    ' Keys compare case-insensitively, so pdffilepath=x matches PDFFilePath. Add throws on a
    ' repeated key, and that error reaches Main's catch.
    Dim dic As New Generic.Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
    For intCount = 0 To parrCmdLineArgs.Length - 1
      Dim strKeyValue As String = parrCmdLineArgs(intCount)
      Dim intIndex As Integer = strKeyValue.IndexOf("=")
      ' Splits at the first "=" only: "PDFParams=A=1;B=2" gives key PDFParams and value "A=1;B=2".
      ' An argument without "=" becomes a key with an empty value.
      Dim strKey As String = If(intIndex < 0, strKeyValue, strKeyValue.Substring(0, intIndex))
      Dim strValue2 As String = If(intIndex < 0, "", strKeyValue.Substring(intIndex + 1))
      dic.Add(strKey, strValue2)
    Next

    AppSettings.PDFFilePath = ""
    If dic.TryGetValue("PDFFilePath", strValue) Then
      AppSettings.PDFFilePath = strValue
    End If

    AppSettings.TextFilePath = ""
    If dic.TryGetValue("TextFilePath", strValue) Then
      AppSettings.TextFilePath = strValue
    End If

    ' At least one of the two output paths is required; a key given with nothing after "=" counts
    ' as missing.
    If String.IsNullOrEmpty(AppSettings.PDFFilePath) And String.IsNullOrEmpty(AppSettings.TextFilePath) Then
      Console.WriteLine("Parameter 'PDFFilePath' fehlt.")
      Return False
    End If

    AppSettings.LLFilePath = ""
    If dic.TryGetValue("LLFilePath", strValue) Then
      AppSettings.LLFilePath = strValue
    End If
    If String.IsNullOrEmpty(AppSettings.LLFilePath) Then
      Console.WriteLine("Parameter 'LLFilePath' fehlt.")
      Return False
    End If

    AppSettings.PDFParams = ""
    If dic.TryGetValue("PDFParams", strValue) Then
      AppSettings.PDFParams = strValue
    End If


    Return True
  End Function

#End Region ' Methods

End Module
