' Extracts files from a zip archive, either one entry or a whole subtree. Both functions open the
' archive read-only and catch every exception, so the caller learns of a failure from the False
' result and the message in prefstrErrMsg.
Imports System.IO
Imports System.IO.Compression

Namespace Common.VB.Classes
''' <summary>
''' Entpacken aus Zip-Dateien
''' </summary>
Public Class ZipFileHelper

    Public Enum Overwrite
        Always
    End Enum

    ''' <summary>
    ''' Entpackt den Eintrag pstrEintrag (Name oder Pfad im Zip) nach pstrZielOrdner; Fehler in prefstrErrMsg
    ''' </summary>
    Public Shared Function ExtractToDirectorySingleEntry(pstrZipFile As String, pstrZielOrdner As String, pstrEintrag As String, penuOverwrite As Overwrite,
                                                         ByRef prefstrErrMsg As String, pProgress As ProgressViewModel) As Boolean
        ' Cleared first, so a caller sees an empty message after success.
        prefstrErrMsg = ""
        Try
            Using zip As ZipArchive = ZipFile.OpenRead(pstrZipFile)
                ' The entry can be named by its full path or by its bare file name, with case
                ' ignored. When two folders hold files of the same name, the first entry in
                ' archive order is taken.
                Dim entry As ZipArchiveEntry = zip.Entries.FirstOrDefault(Function(e) String.Equals(e.FullName, pstrEintrag, StringComparison.InvariantCultureIgnoreCase) OrElse
                                                                                    String.Equals(e.Name, pstrEintrag, StringComparison.InvariantCultureIgnoreCase))
                If entry Is Nothing Then Throw New FileNotFoundException(pstrEintrag & " ist nicht in " & pstrZipFile)
                Directory.CreateDirectory(pstrZielOrdner)
                ' Extraction is flat: "docs/a.txt" lands as pstrZielOrdner\a.txt. Without
                ' overwrite, an existing file makes ExtractToFile throw, which ends up in the
                ' Catch.
                entry.ExtractToFile(Path.Combine(pstrZielOrdner, entry.Name), penuOverwrite = Overwrite.Always)
            End Using
            Return True
        Catch ex As Exception
            ' This also covers the FileNotFoundException for a missing entry.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Entpackt alle Einträge unter pstrPfadImZip ("" = alle) mit ihren Unterordnern nach pstrZielOrdner; Fehler in prefstrErrMsg
    ''' </summary>
    Public Shared Function ExtractToDirectory(pstrZipFile As String, pstrZielOrdner As String, penuOverwrite As Overwrite, pstrPfadImZip As String,
                                              ByRef prefstrErrMsg As String, pProgress As ProgressViewModel) As Boolean
        prefstrErrMsg = ""
        Try
            Using zip As ZipArchive = ZipFile.OpenRead(pstrZipFile)
                ' Folder entries have an empty Name and are skipped. Nothing passed for the prefix
                ' acts like "", which takes every entry. This is a plain string prefix test, so
                ' "doc" also matches "docs/x.txt".
                For Each entry In zip.Entries.Where(Function(e) e.FullName.StartsWith(If(pstrPfadImZip, ""), StringComparison.InvariantCultureIgnoreCase) AndAlso e.Name <> "")
                    ' With prefix "data", entry "data/sub/a.txt" leaves "/sub/a.txt" and is
                    ' trimmed to "sub/a.txt". Without the trim, Path.Combine would treat "/sub..."
                    ' as rooted and drop the target folder.
                    Dim lstrZiel = Path.Combine(pstrZielOrdner, entry.FullName.Substring(If(pstrPfadImZip, "").Length).TrimStart("/"c))
                    Directory.CreateDirectory(Path.GetDirectoryName(lstrZiel))
                    entry.ExtractToFile(lstrZiel, penuOverwrite = Overwrite.Always)
                Next
            End Using
            Return True
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return False
        End Try
    End Function

End Class
End Namespace
