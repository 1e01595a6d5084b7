' Copies files given on the command line into a destination directory, under a name whose UTF-8
' bytes have been rewritten. Main first lets GetAppSettings parse Key=Value arguments into the
' shared AppSettings: FilePaths are split on '|', and DestDir is also read. Only if that returns
' True does Main pass these to RepairFileNames. RepairFileNames rewrites each file name's bytes in
' two passes, builds the source and destination names from them and copies with overwrite. Errors
' end in a message box.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Text

Imports Common
Imports Common.Classes

Imports CdMsgBox = Common.Dialogs.CdMsgBox

Module Program

#Region "Module-Level-Declarations"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Mit übergebenen Parametern [FilePath] und [DestDir], die normalerweise Umlaute in als Dateiname enthalten,
    '''   liegt ein Encoding NFD vor (Non-Presentation-Form), während das Zielverzeichnis
    '''   das Encoding NFC (Presentation-Form), bzw. (Excel-)UTF8-kompatibles Encoding hat.
    ''' </summary>
    ''' <param name="plisFilePaths">List(Of String): Enthält die vollständigen Dateipfade (Parameter)</param>
    ''' <param name="pstrDestDir">String: Enthält das Zielverzeichnis (Parameter)</param>
    Private Sub RepairFileNames(plisFilePaths As List(Of String), pstrDestDir As String)
        Dim strFileName As String
        Dim byFileName As Byte()
        Dim liCharBytes As List(Of Byte)
        For Each strFilePath As String In plisFilePaths
            strFileName = Path.GetFileName(strFilePath)
            byFileName = Encoding.UTF8.GetBytes(strFileName)
            ' The loop stops at Count-2 so a+1 stays in range, and names of zero or one byte skip
            ' it. This first pass rewrites every pair 194,168 into 204,136.
            For a As Integer = 0 To byFileName.Count - 2
                If byFileName(a) = 194 And
                    byFileName(a + 1) = 168 Then
                    byFileName(a) = 204
                    byFileName(a + 1) = 136
                End If
            Next
            ' The copy step looks up the source file under this once-rewritten name, not under the
            ' name as passed in.
            Dim strNFDFileName As String = Encoding.UTF8.GetString(byFileName)
            Dim liDropIdx As New List(Of Integer)
            ' The loop starts at 1 so a-1 exists. For example, bytes 97,204,136 become
            ' 195,164,136, and the index of 136 is recorded.
            For a As Integer = 1 To byFileName.Count - 2
                If byFileName(a) = 204 And
                    byFileName(a + 1) = 136 Then
                    Select Case byFileName(a - 1)
                        Case 97
                            byFileName(a - 1) = 195
                            byFileName(a) = 164

                        Case 111
                            byFileName(a - 1) = 195
                            byFileName(a) = 182

                        Case 117
                            byFileName(a - 1) = 195
                            byFileName(a) = 188

                        Case 65
                            byFileName(a - 1) = 195
                            byFileName(a) = 132

                        Case 79
                            byFileName(a - 1) = 195
                            byFileName(a) = 150

                        Case 85
                            byFileName(a - 1) = 195
                            byFileName(a) = 156

                    End Select
                    ' Records the position of the trailing byte, which is now redundant, so it can
                    ' be removed afterwards.
                    If byFileName(a - 1) = 195 Then liDropIdx.Add(a + 1)

                End If
            Next

            liCharBytes = byFileName.ToList
            ' Removes from the highest index down so the indices still to be removed keep pointing
            ' at the same bytes.
            For i As Integer = liDropIdx.Count - 1 To 0 Step -1
                liCharBytes.RemoveAt(liDropIdx(i))
            Next
            byFileName = liCharBytes.ToArray
            Dim strDestFileName As String = Encoding.UTF8.GetString(byFileName)
            Directory.CreateDirectory(pstrDestDir)
            Dim strSrcPath As String = Path.GetDirectoryName(strFilePath) & "\" & strNFDFileName
            Dim strDestPath As String = pstrDestDir & "\" & strDestFileName
            ' A read-only destination would make the overwriting copy fail, so the flag is cleared
            ' first.
            If File.Exists(strDestPath) Then
                FileHelper.SetFileAttributeReadOnly(strDestPath, False)
            End If

            File.Copy(strSrcPath, strDestPath, True)
            ' The copy takes over the source's attributes, so read-only is cleared again.
            FileHelper.SetFileAttributeReadOnly(strDestPath, False)
        Next

    End Sub

    ''' <summary>Holt und prüft die übergebenen Parameter auf Vollständigkeit</summary>
    ''' <param name="pCmdLineArgs">Array of String: Array der übergebenen Kommandozeilenparameter</param>
    ''' <returns>Boolean: True, wenn keine Fehler; anderenfalls False</returns>
    Private Function GetAppSettings(pCmdLineArgs() As String) As Boolean
        GetAppSettings = False
        Try
            Dim strFilePaths As String = ""
            ' Keys compare case-insensitively, and a repeated key makes Add throw, which the Catch
            ' reports before returning False. The first element from GetCommandLineArgs is the
            ' program path; it becomes a key with an empty value.
            Dim dic As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

            For a As Integer = 0 To pCmdLineArgs.Length - 1
                Dim strParam As String = pCmdLineArgs(a)
                Dim idxOfEq As Integer = strParam.IndexOf("=")

                ' An argument without '=' becomes a key with an empty value, while
                ' 'DestDir=C:\Out\' gives key DestDir and value C:\Out\.
                Dim strKey As String = If(idxOfEq < 0, strParam, strParam.Substring(0, idxOfEq))
                Dim strVal As String = If(idxOfEq < 0, "", strParam.Substring(idxOfEq + 1))
                dic.Add(strKey, strVal)

            Next

            AppSettings.FilePaths.Clear()
            dic.TryGetValue("FilePaths", strFilePaths)
            If Not String.IsNullOrEmpty(strFilePaths) Then
                ' Splitting on '|' turns 'a|b' into two entries and 'a||b' into three, one of them
                ' empty.
                Dim arFnPn() As String = strFilePaths.Split("|"c)
                arFnPn.ToList.ForEach(Sub(str As String) AppSettings.FilePaths.Add(str))
            End If

            If AppSettings.FilePaths.Count = 0 Then
                CdMsgBox.ShowMsg("Fehler: Keine Dateipfade übergeben.", "Parameter-Prüfung", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                Exit Function
            End If

            AppSettings.DestDir = ""
            ' strFilePaths is reused here to receive the DestDir value.
            If dic.TryGetValue("DestDir", strFilePaths) Then
                ' Trailing backslashes are trimmed because a backslash is appended when paths are
                ' built. A value made only of backslashes becomes empty and is rejected below.
                AppSettings.DestDir = strFilePaths.TrimEnd("\"c)
            End If

            If String.IsNullOrEmpty(AppSettings.DestDir) Then
                Windows.MessageBox.Show("Parameter 'DestDir' fehlt.", "Parameter-Prüfung", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
                Exit Function
            End If

            GetAppSettings = True
        Catch ex As Exception
            ErrorHelper.ShowErr(ex, "", Windows.MessageBoxButton.OK)

        End Try

    End Function

    ''' <summary>
    ''' Application-Start
    ''' </summary>
    Sub Main()
        Try
            ' Nothing is copied unless every check passed, and an exception while copying stops
            ' the remaining files.
            If Not GetAppSettings(Environment.GetCommandLineArgs) Then Return
            RepairFileNames(AppSettings.FilePaths, AppSettings.DestDir)

        Catch ex As Exception
            ErrorHelper.ShowErr(ex, "", Windows.MessageBoxButton.OK)

        End Try

    End Sub

#End Region

End Module
