Namespace Classes
''' <summary>
''' Informationen zu einem auf die Arbeitsstation zu installierendem Programm bzw. einem kopierbaren Netzordner und bereits vorhandenen Versionsinformationen vom lokalen System
''' </summary>
Public Class ProgramInfo
    ''' <summary>
    ''' Fields start empty and every setter turns Nothing into "", so the properties never return
    ''' Nothing.
    ''' </summary>
    Private _FileName As String = ""
    Private _Name As String = ""
    Private _ZipName As String = ""

    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = If(value, "")
        End Set
    End Property

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = If(value, "")
        End Set
    End Property

    Public Property ZipName As String
        Get
            Return _ZipName
        End Get
        Set(value As String)
            _ZipName = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Ordner des Programms im bzw. neben dem Velvelor-Ordner (OrdnerGroesseErmitteln)
    ''' </summary>
    Public Property VerzeichnisName As String
End Class
End Namespace
