' Reads and writes Windows INI files through the ANSI kernel32 profile functions. Each shared
' method logs a description of its call at verbose level, calls one API function and converts the
' result. The readers pass a space-padded string as the buffer and cut it to the returned
' character count; for whole sections and section lists they also split it at null characters. The
' writers report success as a non-zero API result. Errors are logged with the call description and
' give the default text, an empty collection or False instead of an exception.
Imports System.Runtime.InteropServices
Imports Common.VB.Classes.Logging

Namespace Common.VB.Classes
''' <summary>
'''   Kapselt die Zugriffe auf INI-Dateien
''' </summary>
Public Class IniFileHelper
#Region "Imports"
  ' Note: Leerzeichen werden abgeschnitten!
  ' Escape-Sequenzen werden ausgeführt!
  ' Kommentare werden nicht geschrieben!
  Private Declare Ansi Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" _
    (ByVal lpApplicationName As String,
    ByVal lpReturnedString As String,
    ByVal nSize As Integer,
    ByVal lpFileName As String) As Integer

  ''' <summary>
  ''' Declare passes each ByVal String as a writable ANSI buffer and copies what the function wrote
  ''' back into the .NET string, which is how the Get functions below fill their Space-padded
  ''' strings.
  ''' </summary>
  Private Declare Ansi Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" _
   (ByVal lpReturnedString As String,
   ByVal nSize As Integer,
   ByVal lpFileName As String) As Integer

  Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
    (ByVal lpApplicationName As String,
    ByVal lpKeyName As String,
    ByVal lpDefault As String,
    ByVal lpReturnedString As String,
    ByVal nSize As Integer,
    ByVal lpFileName As String) As Integer

  Private Declare Ansi Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" _
    (ByVal lpApplicationName As String,
    ByVal lpString As String,
    ByVal lpFileName As String) As Integer

  Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
    (ByVal lpApplicationName As String,
    ByVal lpKeyName As String,
    ByVal lpString As String,
    ByVal lpFileName As String) As Integer
#End Region

  ''' <summary>
  ''' Writes an empty entry list, which the API uses in place of the section's existing key lines.
  ''' </summary>
  Public Shared Function ClearSection(
      ByVal pstrApplikation As String,
      ByVal pstrDatei As String) As Boolean
    Const clsModulName As String = "IniFileHelper.ClearSection"

    ' The same description is used for the verbose trace and as the prefix of the error log entry.
    Dim strInfo As String = String.Format(clsModulName & "(""{0}"", ""{1}"")", pstrApplikation, pstrDatei)
    Logger.WriteEntry(strInfo, Diagnostics.TraceEventType.Verbose)

    Try
      Dim lngErg As Integer
      Dim strEintrag As String = ""

      lngErg = WritePrivateProfileSection(pstrApplikation, strEintrag, pstrDatei)

      Return lngErg <> 0
    Catch ex As Exception
      Logger.WriteEntry(strInfo & vbNewLine & ErrorHelper.GetErrMsg(ex))
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns pstrDefaultText when the file is missing, when an exception occurs, or when the key is
  ''' absent, because the API then copies the default into the buffer.
  ''' </summary>
  Public Shared Function ReadFromIni(
      pstrApplikation As String,
      pstrSchluessel As String,
      pstrDefaultText As String,
      pstrDatei As String) As String
    Const clsModulName As String = "IniFileHelper.ReadFromIni"

    Dim strInfo As String = String.Format(clsModulName & "(""{0}"", ""{1}"", ""{2}"", ""{3}"")",
                                          pstrApplikation, pstrSchluessel, pstrDefaultText, pstrDatei)
    Logger.WriteEntry(strInfo, Diagnostics.TraceEventType.Verbose)

    Dim lngErg As Integer
    ' The API copies at most nSize minus one characters, so values longer than 511 characters come
    ' back cut off.
    Dim strReturnParameter As String = Space(512)

    Try
      If Not IO.File.Exists(pstrDatei) Then Return pstrDefaultText

      lngErg = GetPrivateProfileString(pstrApplikation, pstrSchluessel, pstrDefaultText, strReturnParameter, 512, pstrDatei)

      ' The return value counts the copied characters without the terminating null. For the value
      ' "abc" it is 3, so Left drops the padding and gives "abc".
      ReadFromIni = Left(strReturnParameter, lngErg)
    Catch ex As Exception
      Logger.WriteEntry(strInfo & vbNewLine & ErrorHelper.GetErrMsg(ex))
      Return pstrDefaultText
    End Try
  End Function

  ''' <summary>
  ''' A missing file, an empty section or an error gives an empty dictionary.
  ''' </summary>
  Public Shared Function ReadSection(
      pstrApplikation As String,
      pstrDatei As String) As Dictionary(Of String, String)
    Const clsModulName As String = "IniFileHelper.ReadSection"

    Dim strInfo As String = String.Format(clsModulName & "(""{0}"", ""{1}"")", pstrApplikation, pstrDatei)
    Logger.WriteEntry(strInfo, Diagnostics.TraceEventType.Verbose)

    Try
      Dim lngErg As Integer = 0
      Dim strReturnParameter As String = Space(32767)
      Dim dic As New Dictionary(Of String, String)

      If IO.File.Exists(pstrDatei) Then
        ' The buffer receives "key=value" entries separated by nulls, up to 32767 characters.
        ' Splitting it leaves empty fragments, which have no "=" and are skipped.
        lngErg = GetPrivateProfileSection(pstrApplikation, strReturnParameter, 32767, pstrDatei)
        Dim strAlleEinträge = Left(strReturnParameter, lngErg)
        For Each strEintrag In strAlleEinträge.Split(Chr(0))
          ' Only the first "=" splits, so "a=b=c" gives key "a" with value "b=c". The default
          ' dictionary comparer is case-sensitive, so "Key" and "key" are both kept.
          Dim idxGleichheit = strEintrag.IndexOf("=")
          If idxGleichheit >= 0 Then
            ' Mid is 1-based. For "Key=Val", idxGleichheit is 3, Left gives "Key" and Mid(…, 5)
            ' gives "Val". For a key that appears twice, the first occurrence is kept.
            Dim strSchluessel = Left(strEintrag, idxGleichheit)
            If Not dic.ContainsKey(strSchluessel) Then
              dic.Add(strSchluessel, Mid(strEintrag, idxGleichheit + 2))
            End If
          End If
        Next
      End If

      Return dic
    Catch ex As Exception
      Logger.WriteEntry(strInfo & vbNewLine & ErrorHelper.GetErrMsg(ex))
      Return New Dictionary(Of String, String)
    End Try
  End Function

  Public Shared Function ReadSectionNames(pstrDatei As String) As List(Of String)
    Const clsModulName As String = "IniFileHelper.ReadSectionNames"

    Dim strInfo As String = String.Format(clsModulName & "(""{0}"")", pstrDatei)
    Logger.WriteEntry(strInfo, Diagnostics.TraceEventType.Verbose)

    Try
      Dim lngErg As Integer
      Dim strReturnParameter As String = Space(32767)

      Dim lis As New List(Of String)
      If IO.File.Exists(pstrDatei) Then
        ' Section names arrive null-separated in one buffer, and the empty pieces left by the
        ' trailing nulls are dropped.
        lngErg = GetPrivateProfileSectionNames(strReturnParameter, 32767, pstrDatei)
        Dim strAlleEinträge = Left(strReturnParameter, lngErg)
        For Each strEintrag In strAlleEinträge.Split(Chr(0))
          If Not String.IsNullOrEmpty(strEintrag) Then
            lis.Add(strEintrag)
          End If
        Next
      End If

      Return lis
    Catch ex As Exception
      Logger.WriteEntry(strInfo & vbNewLine & ErrorHelper.GetErrMsg(ex))
      Return New List(Of String)
    End Try
  End Function

  ''' <summary>
  ''' Replaces the entries of a section with the pairs in the dictionary; Nothing returns False
  ''' without calling the API.
  ''' </summary>
  Public Shared Function WriteSection(
       pstrApplikation As String,
       pdicSections As Dictionary(Of String, String),
       pstrDatei As String) As Boolean
    Const clsModulName As String = "IniFileHelper.WriteSection"

    ' The dictionary is logged as {{"k", "v"}, ...} or as {Nothing}, so this line runs before the
    ' Nothing check without failing.
    Dim strInfo As String = String.Format(clsModulName & "(""{0}"", {1}, ""{2}"")",
                                          pstrApplikation, "{" + If(IsNothing(pdicSections), "Nothing", String.Join(", ", pdicSections.ToArray().Select(Function(kvp) "{""" & kvp.Key & """, """ & kvp.Value & """}"))) + "}", pstrDatei)
    Logger.WriteEntry(strInfo, Diagnostics.TraceEventType.Verbose)

    Try
      If IsNothing(pdicSections) Then Return False

      ' Builds the null-separated list the API expects. {"A":"1","B":"2"} gives "A=1", null,
      ' "B=2", null, and the terminator added by marshalling closes the list with the double null.
      Dim strEintrag As String =
      String.Join(vbNullChar, pdicSections.Select(Function(kvp) kvp.Key & "=" & kvp.Value)) & vbNullChar
      Dim lngErg As Integer

      lngErg = WritePrivateProfileSection(pstrApplikation, strEintrag, pstrDatei)

      Return lngErg <> 0
    Catch ex As Exception
      Logger.WriteEntry(strInfo & vbNewLine & ErrorHelper.GetErrMsg(ex))
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The API creates the file and the section when needed.
  ''' </summary>
  Public Shared Function WriteToIni(
    pstrApplikation As String,
    pstrSchluessel As String,
    pstrEintrag As String,
    pstrDatei As String) As Boolean
    Const clsModulName As String = "IniFileHelper.WriteToIni"

    Dim strInfo As String = String.Format(clsModulName & "(""{0}"", ""{1}"", ""{2}"", ""{3}"")",
                                          pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)
    Logger.WriteEntry(strInfo, Diagnostics.TraceEventType.Verbose)

    Try
      Dim lngErg As Integer

      ' A Nothing key is passed as a null pointer, which makes the API delete the whole section; a
      ' Nothing pstrEintrag deletes only the key.
      lngErg = WritePrivateProfileString(pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)

      Return lngErg <> 0
    Catch ex As Exception
      Logger.WriteEntry(strInfo & vbNewLine & ErrorHelper.GetErrMsg(ex))
      Return False
    End Try
  End Function
End Class
End Namespace
