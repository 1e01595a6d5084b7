' Keeps a text log file in a folder under the synchro server path, with the newest entry first.
' WriteProtokoll rewrites the whole file on each call, CheckProtokollFileSize empties the file
' once it passes the size limit, and GetProtokoll returns its lines to callers. All three share
' the lazily cached folder path and show errors through CdMsgBox instead of throwing.
Imports System.IO
Imports System.Windows
Imports Common.VB

Public Class Protokoll
    Private Const ProtokollFileName As String = "SynchroProtokoll.txt"
    Private Const MaxSizeProtokoll As Long = 100000  '100 KB

    Private Shared _ProtokollPath As String
    Private Shared ReadOnly Property ProtokollPath As String
        Get
            ' The folder is read from AppSettings only on first use and then cached, so later
            ' changes to that setting are not picked up.
            If String.IsNullOrEmpty(_ProtokollPath) Then
                _ProtokollPath = AppSettings.PhotoAppSynchroPathServer & "Protokoll\"
            End If
            Return _ProtokollPath
        End Get
    End Property

    Public Shared Sub CheckProtokollFileSize()
        Try
            Dim strFname As String = ProtokollPath & ProtokollFileName

            If File.Exists(strFname) Then
                ' Length is measured in bytes, so a file of 100001 bytes is deleted. The note
                ' written afterwards shows the limit as 100000 / 1024 = 97.65625 KB.
                If New IO.FileInfo(strFname).Length > MaxSizeProtokoll Then
                    File.Delete(strFname)
                    WriteProtokoll("============================================================================================================================================" & vbNewLine &
                                   "Protokolldatei am: " & Date.Today.ToString("dd.MM.yy") & " geleert, da max. Größe (" & (MaxSizeProtokoll / 1024).ToString & "KB) überschritten war.")
                End If
            End If

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Public Shared Sub WriteProtokoll(pstrText As String)
        Try
            Dim strPath As String = ProtokollPath

            If Not Directory.Exists(strPath) Then Directory.CreateDirectory(strPath)
            strPath = strPath & "\" & ProtokollFileName

            ' The old lines are read before the file is deleted and are written back after the new
            ' text, so the newest entry always comes first. Each call therefore costs a full read
            ' and rewrite of the file.
            Dim objContent As String() = Nothing
            If File.Exists(strPath) Then
                objContent = IO.File.ReadAllLines(strPath)
                File.Delete(strPath)
            End If

            Using objWriter As StreamWriter = IO.File.AppendText(strPath)
                objWriter.WriteLine(pstrText)
                If Not IsNothing(objContent) Then
                    For Each strText As String In objContent
                        objWriter.WriteLine(strText)
                    Next
                End If
            End Using


        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Public Shared Function GetProtokoll() As String()
        Try
            Dim strPath As String = ProtokollPath & ProtokollFileName
            Dim objContent As String() = Nothing
            If File.Exists(strPath) Then
                objContent = File.ReadAllLines(strPath)
            End If
            ' Returns Nothing, not an empty array, when the file is missing, so callers must check
            ' for it.
            Return objContent

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing

        End Try
    End Function
End Class
