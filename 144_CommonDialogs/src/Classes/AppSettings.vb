''' <summary>
''' The tool's start settings (Program.GetAppSettings): the files to copy and the target folder.
''' </summary>
Friend Class AppSettings

    Friend Shared ReadOnly Property FilePaths As New List(Of String)

    Friend Shared Property DestDir As String = ""

End Class
