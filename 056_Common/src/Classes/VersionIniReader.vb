' Reads Version.ini in the server's Setups\Restore folder and turns each of its sections into a
' VersionIniSection. The file path is built once from a lazily created InstallInfo and cached in a
' shared field, so every later call reads the same file. GetVersionIniSections first asks
' IniFileHelper for the section list, then reads the EXEName, Version, VersionServer and ModulNr
' keys of each section.
Imports Common.VB.Classes

Namespace Classes
''' <summary>
''' Versionsinformationen aus der Version.INI in der Velvelor Restore Datei auslesen
''' </summary>
Public Class VersionIniReader
#Region "Felder"
    Private Shared _InstallInfo As InstallInfo = Nothing
    Private Shared _VersionIniFilePath As String = ""
#End Region

#Region "Properties - private"
    ''' <summary>
    ''' InstallInfo Objekt um Schnittstellen-Infos zu ermitteln
    ''' </summary>
    Private Shared ReadOnly Property InstallInfo() As InstallInfo
        Get
            If IsNothing(_InstallInfo) Then
                _InstallInfo = New InstallInfo
            End If
            Return _InstallInfo
        End Get
    End Property

    ''' <summary>
    ''' Built on first use and reused afterwards; trailing backslashes of the server path are
    ''' trimmed first, so "D:\Velvelor\" gives "D:\Velvelor\Setups\Restore\Version.ini".
    ''' </summary>
    Private Shared ReadOnly Property VersionIniFilePath() As String
        Get
            If String.IsNullOrEmpty(_VersionIniFilePath) Then
                _VersionIniFilePath = InstallInfo.GetVelvelorPathServer.TrimEnd("\"c) & "\Setups\Restore\Version.ini"
            End If
            Return _VersionIniFilePath
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' List mit allen Abschnitten aus der Version.Ini
    ''' </summary>
    Public Shared Function GetVersionIniSections(ByRef prefstrErrorMsg As String) As List(Of VersionIniSection)
        prefstrErrorMsg = ""

        Try
            ' The result is split at Chr(0), and each piece, including any empty one the split
            ' produces, is treated as a section name and gets its own list entry.
            Dim aryTmpEntries As String() = IniFileHelper.ReadFromIni(Nothing, Nothing, Nothing, VersionIniFilePath).Split(Chr(0))
            Dim lstVersionIniSections As New List(Of VersionIniSection)

            For Each strIniSection As String In aryTmpEntries
                Dim objIniSection As New VersionIniSection
                With objIniSection
                    .SectionName = strIniSection
                    .EXEName = IniFileHelper.ReadFromIni(strIniSection, "EXEName", "", VersionIniFilePath)
                    .Version = IniFileHelper.ReadFromIni(strIniSection, "Version", "", VersionIniFilePath)
                    .VersionServer = IniFileHelper.ReadFromIni(strIniSection, "VersionServer", "", VersionIniFilePath)

                    Dim strTmpModulNr As String = IniFileHelper.ReadFromIni(strIniSection, "ModulNr", "", VersionIniFilePath)
                    ' A missing or non-numeric ModulNr leaves 0, because TryParse writes 0 on
                    ' failure and VB copies the ByRef result back into the property.
                    Integer.TryParse(strTmpModulNr, .ModulNr)
                End With

                lstVersionIniSections.Add(objIniSection)
            Next

            Return lstVersionIniSections

        Catch ex As Exception
            prefstrErrorMsg = ErrorHelper.GetErrMsg(ex, True)

            ' On any exception the partly filled list is discarded, and an empty list is returned
            ' with the message set.
            Return New List(Of VersionIniSection)
        End Try
    End Function
#End Region

End Class
End Namespace
