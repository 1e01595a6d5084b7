' Wraps the ANSI kernel32 private-profile functions as shared methods that read and write INI
' values, whole sections and section names. Every method logs its call and arguments at Verbose
' level. On an exception it logs a Warning and returns a fallback instead of rethrowing: False,
' the default text, or an empty collection.
Imports Common.VB.Classes.Logging

Namespace Common.VB.Classes
Public Class IniFileHelper
#Region "API declarations"

  ''' <summary>
  ''' The A aliases marshal strings as ANSI. VB copies a Declare's ByVal String back after the call,
  ''' which is how the Space-filled buffers below receive their results.
  ''' </summary>
  Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpApplicationName As String,
                      ByVal lpReturnedString As String,
                      ByVal nSize As Int32,
                      ByVal lpFileName As String) As Int32

  Private Declare Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpReturnedString As String,
                       ByVal nSize As Int32,
                       ByVal lpFileName As String) As Int32


  Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String,
                      ByVal lpKeyName As String,
                      ByVal lpDefault As String,
                      ByVal lpReturnedString As String,
                      ByVal nSize As Int32,
                      ByVal lpFileName As String) As Int32


  Private Declare Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpApplicationName As String,
                      ByVal lpString As String,
                      ByVal lpFileName As String) As Int32


  Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String,
                      ByVal lpKeyName As String,
                      ByVal lpString As String,
                      ByVal lpFileName As String) As Int32


#End Region

  ''' <summary>
  ''' Writing an empty key list replaces the section's entries with none. The Int32 result converts
  ''' to True when it is non-zero.
  ''' </summary>
  Public Shared Function ClearSection(ByVal pstrApplikation As String, ByVal pstrDatei As String) As Boolean
    Dim strThisMethod As String = $"IniFileHelper.ClearSection(""{pstrApplikation}"", ""{pstrDatei}"")"
    Logger.WriteEntry(strThisMethod, TraceEventType.Verbose, "")

    Try

      Dim result As Int32
      Dim strSetting As String = ""

      'Set INI File Value
      result = WritePrivateProfileSection(pstrApplikation, strSetting, pstrDatei)


      Return result
    Catch ex As Exception
      Logger.WriteEntry(strThisMethod & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")

      Return False
    End Try

  End Function


  Public Shared Function ReadFromIni(ByVal pstrApplikation As String, ByVal pstrSchluessel As String, ByVal pstrDefaultText As String, ByVal pstrDatei As String) As String
    Dim strThisMethod As String = $"IniFileHelper.ReadFromIni(""{pstrApplikation}"", ""{pstrSchluessel}"", ""{pstrDefaultText}"", ""{pstrDatei}"")"
    Logger.WriteEntry(strThisMethod, TraceEventType.Verbose, "")

    Try

      Dim result As Int32
      Dim strResult As String
      ' Leaves room for 511 characters plus the terminating null, so longer values come back
      ' truncated.
      Dim strSetting As String = Space(512)


      If Not IO.File.Exists(pstrDatei) Then Return pstrDefaultText


      'Set INI File Value
      result = GetPrivateProfileString(pstrApplikation, pstrSchluessel, pstrDefaultText, strSetting, 512, pstrDatei)

      ' The API returns the number of characters copied without the null, so Left drops the unused
      ' spaces of the buffer.
      strResult = Left(strSetting, result)

      Return strResult
    Catch ex As Exception
      Logger.WriteEntry(strThisMethod & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")

      Return pstrDefaultText
    End Try

  End Function

  Public Shared Function ReadSection(ByVal pstrApplikation As String, ByVal pstrDatei As String) As Dictionary(Of String, String)
    Dim strThisMethod As String = $"IniFileHelper.ReadSection(""{pstrApplikation}"", ""{pstrDatei}"")"
    Logger.WriteEntry(strThisMethod, TraceEventType.Verbose, "")

    Try

      Dim intSize As Int32 = 0
      ' A section longer than this buffer comes back truncated.
      Dim strSetting As String = Space(32767)
      Dim result As Dictionary(Of String, String) = New Dictionary(Of String, String)


      If IO.File.Exists(pstrDatei) Then
        intSize = GetPrivateProfileSection(pstrApplikation, strSetting, 32767, pstrDatei)

        ' Entries arrive separated by nulls. The trailing separator yields an empty string, which
        ' the "=" test below drops along with any line that has no "=".
        Dim lines As String() = Left(strSetting, intSize).Split(ControlChars.NullChar)
        For Each Line As String In lines
          Dim pos As Integer = Line.IndexOf("=")
          If pos >= 0 Then
            ' IndexOf is zero-based and Mid is one-based, so pos + 2 starts just after the "=".
            ' For "Port=8080", pos is 4, which gives the key "Port" and the value "8080". A
            ' repeated key makes Add throw, and the catch then returns an empty dictionary.
            result.Add(Left(Line, pos), Mid(Line, pos + 2))
          End If
        Next
      End If

      Return result
    Catch ex As Exception
      Logger.WriteEntry(strThisMethod & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")

      Return New Dictionary(Of String, String)
    End Try
  End Function

  Public Shared Function ReadSectionNames(ByVal pstrDatei As String) As List(Of String)
    Dim strThisMethod As String = $"IniFileHelper.ReadSectionNames(""{pstrDatei}"")"
    Logger.WriteEntry(strThisMethod, TraceEventType.Verbose, "")

    Try

      Dim result As Int32
      Dim strSetting As String = Space(32767)
      Dim strReturnes As List(Of String) = New List(Of String)


      If IO.File.Exists(pstrDatei) Then
        result = GetPrivateProfileSectionNames(strSetting, 32767, pstrDatei)

        Dim lines As String() = Left(strSetting, result).Split(ControlChars.NullChar)
        For Each Line As String In lines
          If Not String.IsNullOrEmpty(Line) Then strReturnes.Add(Line)
        Next
      End If

      Return strReturnes
    Catch ex As Exception
      Logger.WriteEntry(strThisMethod & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")

      Return New List(Of String)
    End Try
  End Function

  Public Shared Function WriteSection(ByVal pstrApplikation As String, ByVal pdicSections As Dictionary(Of String, String), ByVal pstrDatei As String) As Boolean
    ' Built before the Try so that a Nothing dictionary is still logged.
    Dim strParam1 As String = "{" & If(Not IsNothing(pdicSections), String.Join(", ", pdicSections.ToArray.Select(Function(kvp) "{""" & kvp.Key & """, """ & kvp.Value & """}")), "Nothing") & "}"
    Dim strThisMethod As String = $"IniFileHelper.WriteSection(""{pstrApplikation}"", {strParam1}, ""{pstrDatei}"")"
    Logger.WriteEntry(strThisMethod, TraceEventType.Verbose, "")

    Try
      If IsNothing(pdicSections) Then Return False

      Dim lp As String = Chr(0)


      ' Each entry becomes key=value followed by a null, and marshaling adds the final null of the
      ' double-null list. The section's existing keys are replaced, so keys missing from the
      ' dictionary are removed.
      Return WritePrivateProfileSection(pstrApplikation, String.Join(lp, pdicSections.Select(Function(kvp) kvp.Key & "=" & kvp.Value)) & lp, pstrDatei)

    Catch ex As Exception
      Logger.WriteEntry(strThisMethod & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")

      Return False
    End Try

  End Function

  Public Shared Function WriteToIni(ByVal pstrApplikation As String, ByVal pstrSchluessel As String, ByVal pstrEintrag As String, ByVal pstrDatei As String) As Boolean
    Dim strThisMethod As String = $"IniFileHelper.WriteToIni(""{pstrApplikation}"", ""{pstrSchluessel}"", ""{pstrEintrag}"", ""{pstrDatei}"")"
    Logger.WriteEntry(strThisMethod, TraceEventType.Verbose, "")

    Try

      ' A Nothing key removes the whole section, and a Nothing value removes only that key.
      Return WritePrivateProfileString(pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)
    Catch ex As Exception
      Logger.WriteEntry(strThisMethod & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")

      Return False
    End Try

  End Function

End Class
End Namespace
