' Reads and writes INI-style profile files through the ANSI Win32 private-profile functions,
' exposing single values, whole sections as dictionaries and the list of section names. Each
' public method first logs its call and arguments through Logger at Verbose level, then calls the
' API inside a Try. An exception inside that Try is logged at Warning with the error text and
' turned into a neutral result: False, the default text, or an empty collection. Reads of a
' missing file return those neutral results without calling the API, while writes go straight to
' the API.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports Common.VB.Classes.Logging
Imports System.Diagnostics
Imports System.IO

Namespace Common.VB.Classes
Public Class IniFileHelper

    ''' <summary>
    ''' The Declare Ansi form marshals each String as ANSI text and lets the API fill a preallocated
    ''' String buffer, which is how the read methods receive their results.
    ''' </summary>
    Private Declare Ansi Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpApplicationName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Ansi Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Ansi Function WritePrivateProfileSection Lib "kernel32" Alias "WritePrivateProfileSectionA" (ByVal lpApplicationName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Shared Function ClearSection(pstrApplikation As String, pstrDatei As String) As Boolean
        Dim lstrLoggerText As String

        lstrLoggerText = String.Format("IniFileHelper.ClearSection(""{0}"", ""{1}"")", pstrApplikation, pstrDatei)
        Logger.WriteEntry(lstrLoggerText, TraceEventType.Verbose)

        Try
            Dim lintRet As Integer
            Dim lstrStringNulByte As String = ""

            ' An empty string as the section body replaces all keys of the section with nothing; a
            ' nonzero return means the API reported success, zero means it failed.
            lintRet = WritePrivateProfileSection(pstrApplikation, lstrStringNulByte, pstrDatei)
            ClearSection = (Not (lintRet = 0))

        Catch ex As Exception
            Logger.WriteEntry(lstrLoggerText & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning)
            Return False
        End Try
    End Function

    Public Shared Function ReadFromIni(pstrApplikation As String, pstrSchluessel As String, pstrDefaultText As String, pstrDatei As String) As String
        'Funktion: Wert eines Schlüssels einer Applikation lesen 
        'Parameter: Applikation, Schlüssel, Default(falls Schlüssel nicht exist.), Dateiname
        Dim lstrLoggerText As String

        lstrLoggerText = String.Format("IniFileHelper.ReadFromIni(""{0}"", ""{1}"", ""{2}"", ""{3}"")", pstrApplikation, pstrSchluessel, pstrDefaultText, pstrDatei)
        Logger.WriteEntry(lstrLoggerText, TraceEventType.Verbose)

        Dim lintRet As Integer
        ' 512 spaces give the API room for up to 511 characters plus its terminating null; a
        ' longer value comes back cut off.
        Dim lstrBuffer As String = Space$(512)

        Try
            ' A missing file returns the default at once, without calling the API.
            If Not File.Exists(pstrDatei) Then
                Return pstrDefaultText
            End If

            ' The API copies the value, or the default when the section or key is missing, and
            ' returns the copied length without the terminating null. Left keeps just those
            ' characters, e.g. value "abc" gives 3 and returns "abc" instead of "abc" followed by
            ' padding spaces.
            lintRet = GetPrivateProfileString(pstrApplikation, pstrSchluessel, pstrDefaultText, lstrBuffer, 512, pstrDatei)
            Return Left(lstrBuffer, lintRet)
        Catch ex As Exception
            Logger.WriteEntry(lstrLoggerText & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning)
            Return pstrDefaultText
        End Try
    End Function

    Public Shared Function ReadSection(pstrApplikation As String, pstrDatei As String) As Dictionary(Of String, String)
        Dim lstrLoggerText As String

        lstrLoggerText = String.Format("IniFileHelper.ReadSection(""{0}"", ""{1}"")", pstrApplikation, pstrDatei)
        Logger.WriteEntry(lstrLoggerText, TraceEventType.Verbose)

        Try
            Dim LintRet As Integer = 0
            ' 32767 characters is the buffer size handed to the API; a section whose text is
            ' longer is cut off by the API.
            Dim lstrBuffer As String = Space$(32767)
            Dim ldicSectionsDict As New Dictionary(Of String, String)

            If File.Exists(pstrDatei) Then
                ' The API fills the buffer with entries like "Port=80", each ended by a null, and
                ' returns their length without the final null, so Left plus Split yields the
                ' entries and an empty trailing item.
                LintRet = GetPrivateProfileSection(pstrApplikation, lstrBuffer, 32767, pstrDatei)
                Dim larrSplit As String() = Left(lstrBuffer, LintRet).Split(ControlChars.NullChar)

                For Each lstrEntry As String In larrSplit
                    ' Entries without "=", including the empty trailing item, are skipped, and
                    ' only the first "=" splits, so a value may itself contain "=". IndexOf is
                    ' zero-based and Mid one-based: for "Port=80" the index is 4, Left(…,4) is
                    ' "Port" and Mid(…,6) is "80".
                    Dim lintPosEqual As Integer = lstrEntry.IndexOf("=")
                    If lintPosEqual >= 0 Then
                        ' Add throws on a repeated key, which the Catch turns into an empty
                        ' dictionary for the whole section.
                        ldicSectionsDict.Add(Left(lstrEntry, lintPosEqual), Mid(lstrEntry, lintPosEqual + 2))
                    End If
                Next
            End If

            Return ldicSectionsDict
        Catch ex As Exception
            Logger.WriteEntry(lstrLoggerText & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning)
            Return New Dictionary(Of String, String)
        End Try
    End Function

    Public Shared Function ReadSectionNames(pstrDatei As String) As List(Of String)
        Dim lstrLoggerText As String

        lstrLoggerText = String.Format("IniFileHelper.ReadSectionNames(""{0}"")", pstrDatei)
        Logger.WriteEntry(lstrLoggerText, TraceEventType.Verbose)

        Try
            Dim lintRet As Integer
            Dim lstrBuffer As String = Space$(32767)
            Dim llstReturn As New List(Of String)

            If File.Exists(pstrDatei) Then
                lintRet = GetPrivateProfileSectionNames(lstrBuffer, 32767, pstrDatei)
                ' Section names arrive null-separated like the section entries; the empty pieces
                ' left by the trailing nulls are dropped below.
                Dim larrSplit As String() = Left(lstrBuffer, lintRet).Split(ControlChars.NullChar)

                For Each lstrEntry As String In larrSplit
                    If Not String.IsNullOrEmpty(lstrEntry) Then
                        llstReturn.Add(lstrEntry)
                    End If
                Next
            End If

            Return llstReturn
        Catch ex As Exception
            Logger.WriteEntry(lstrLoggerText & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning)
            Return New List(Of String)
        End Try
    End Function

    Public Shared Function WriteSection(pstrApplikation As String, pdicSections As Dictionary(Of String, String), pstrDatei As String) As Boolean
        Dim lstrLoggerText As String
        Dim lstrParamText As String
        Dim lstrSectionsText As String

        If Not IsNothing(pdicSections) Then
            ' The dictionary is rendered as {"key", "value"} pairs only for the log text; a
            ' Nothing dictionary is logged as Nothing and makes the method return False.
            lstrSectionsText = String.Join(", ", (From kvp In pdicSections Select "{""" & kvp.Key & """, """ & kvp.Value & """}").ToArray)
        Else
            lstrSectionsText = "Nothing"
        End If

        lstrParamText = "{" & lstrSectionsText & "}"
        lstrLoggerText = String.Format("IniFileHelper.WriteSection(""{0}"", {1}, ""{2}"")", pstrApplikation, lstrParamText, pstrDatei)
        Logger.WriteEntry(lstrLoggerText, TraceEventType.Verbose)

        Try
            If IsNothing(pdicSections) Then
                Return False
            Else
                Dim lstrStringNulByte As String

                ' Builds "k1=v1", null, "k2=v2", null; the marshalled string adds one more null,
                ' giving the double-null-terminated list the API expects. The section's previous
                ' keys are replaced, so an empty dictionary leaves the section empty.
                lstrStringNulByte = String.Join(vbNullChar, (From kvp In pdicSections Select kvp.Key & "=" & kvp.Value).ToArray) + vbNullChar
                Return (WritePrivateProfileSection(pstrApplikation, lstrStringNulByte, pstrDatei) <> 0)
            End If

        Catch ex As Exception
            Logger.WriteEntry(lstrLoggerText & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning)
            Return False
        End Try
    End Function

    Public Shared Function WriteToIni(pstrApplikation As String, pstrSchluessel As String, pstrEintrag As String, pstrDatei As String) As Boolean
        Dim lstrLoggerText As String

        lstrLoggerText = String.Format("IniFileHelper.WriteToIni(""{0}"", ""{1}"", ""{2}"", ""{3}"")", pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei)
        Logger.WriteEntry(lstrLoggerText, TraceEventType.Verbose)

        Try
            ' Nothing as key or entry is passed straight to the API, which then deletes the whole
            ' section or the key instead of writing; a nonzero return means success.
            Return (WritePrivateProfileString(pstrApplikation, pstrSchluessel, pstrEintrag, pstrDatei) <> 0)
        Catch ex As Exception
            Logger.WriteEntry(lstrLoggerText & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning)
            Return False
        End Try
    End Function

End Class
End Namespace
