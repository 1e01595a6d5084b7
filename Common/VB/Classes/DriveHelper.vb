Imports System.IO

Namespace Common.VB.Classes
''' <summary>
''' Angaben zum Laufwerk eines Pfades
''' </summary>
Public Class DriveHelper

    ''' <summary>
    ''' Freier Platz (Bytes) auf dem Laufwerk des Pfades
    ''' </summary>
    Public Shared Function GetAvailableFreeSpace(pstrPfad As String) As Long
        Return New DriveInfo(Path.GetPathRoot(Path.GetFullPath(pstrPfad))).AvailableFreeSpace
    End Function

    ''' <summary>
    ''' Art des Laufwerks des Pfades (Fixed, Network, Removable, …)
    ''' </summary>
    Public Shared Function GetDriveType(pstrPfad As String) As String
        Return New DriveInfo(Path.GetPathRoot(Path.GetFullPath(pstrPfad))).DriveType.ToString
    End Function

End Class
End Namespace
