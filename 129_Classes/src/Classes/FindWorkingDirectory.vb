' Finds the nearest directory, starting at the executing assembly's folder and walking up, that
' contains exactly one '.git' subdirectory. The result is cached in dirWork and returned with a
' trailing backslash. intCode counts the steps for the error message thrown when no such directory
' exists.
Imports Common.VB.Interfaces
Imports System.IO
Imports System.Reflection


Namespace Classes

Public Module FindWorkingDirectory

#Region " # o - Module Variables --------------------------------------------------- o "
    Public dirWork As DirectoryInfo
    Private intCode As Integer
#End Region  ' Module Variables ------------------------------------------------------ o

    Public Function FindWorkingDirectory() As String
        Dim strDirPath As String = ""
        'page--------------------------------------------------------------------------o

        If dirWork Is Nothing Then
            intCode = 0
            FindWorkDir()
        End If
        If Not dirWork Is Nothing Then
            strDirPath = dirWork.FullName
        Else
            Throw New Exception("FindWorkingDirectory: can't find working directory (code=" & intCode & ")")
        End If

        If Not strDirPath.EndsWith("\") Then strDirPath &= "\"
        Return strDirPath
    End Function

#Region " # o - modulare Hilfsfunktionen -------------------------------------------- o "

    Private Sub FindWorkDir()
        intCode += 1
        dirWork = New FileInfo(Assembly.GetExecutingAssembly().Location).Directory
        'page--------------------------------------------------------------------------o

        If Not dirWork Is Nothing Then
            ' Each step up adds 100 to intCode. For example, with no '.git' at the three levels
            ' C:\a\b, C:\a and C:\, the loop ends at the root's Nothing parent with intCode 301.
            Do While dirWork.GetDirectories(".git").Count <> 1
                intCode += 100
                dirWork = dirWork.Parent
                If dirWork Is Nothing Then Exit Do
            Loop
        End If
    End Sub

#End Region  ' # o - modulare Hilfsfunktionen --------------------------------------- o

End Module

End Namespace
