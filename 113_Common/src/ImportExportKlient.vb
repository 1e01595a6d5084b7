''' <summary>
''' Result codes of the document transfer to the web server (6001 = file uploaded and registered, 6002 = upload
''' failed, as PhotoAppSynchro reads them).
''' </summary>
Public Class ImportExportKlient

    Public Enum ErrorCodes
        FileTransferOK = 6001
        WebServerError = 6002
        DatabaseError = 6003
        InvalidData = 6004
    End Enum

End Class
