' Holds application-wide settings in one mutable object. These are the DataAccess instance, the
' global settings entity, the UI theme name, a license flag and several file system paths. Almost
' every property wraps its field with no validation, so it returns exactly what a caller last
' assigned, and string properties start out as Nothing. FirmenNr is the only property without a
' field of its own: it reads and writes the company number held by DataAccess, so DataAccess has
' to be assigned before FirmenNr is used.
Namespace Classes
    Public Class AppSettings

        ''' <summary>
        ''' Backing field of WinArchivDMSLizenziert; its name differs from the property, so search
        ''' for both names when tracing the flag.
        ''' </summary>
        Private _ArchivDMSLizenziert As Boolean
        ''' <summary>
        ''' Shared with FirmenNr, which stores nothing itself and forwards every read and write to
        ''' this object.
        ''' </summary>
        Private _DataAccess As Common.VB.Classes.DataAccess
        Private _Einstellungen As Common.VB.Data.Entities.XTelefoniePlusGlobalEinstellungen
        Private _TelerikTheme As String
        Private _WinArchivDMSPath As String
        Private _WinArchivPath As String
        Private _VelvelorClientName As String
        Private _VelvelorDokuPath As String
        Private _VelvelorPathClient As String
        Private _VelvelorPathServer As String
        Private _WinLizenzierungPath As String

        Public Property DataAccess As Common.VB.Classes.DataAccess
            Get
                Return _DataAccess
            End Get

            Set(value As Common.VB.Classes.DataAccess)
                _DataAccess = value
            End Set
        End Property

        Public Property Einstellungen As Common.VB.Data.Entities.XTelefoniePlusGlobalEinstellungen
            Get
                Return _Einstellungen
            End Get

            Set(value As Common.VB.Data.Entities.XTelefoniePlusGlobalEinstellungen)
                _Einstellungen = value
            End Set
        End Property

        Public Property FirmenNr As Integer
            Get
                ' Reading before DataAccess is assigned raises an InvalidOperationException with a
                ' German message rather than a null reference.
                If (IsNothing(_DataAccess)) Then Throw New InvalidOperationException("DataAccess-Klasse wurde noch nicht initialisiert.")
                Return (DataAccess.FirmenNr)
            End Get

            Set(value As Integer)
                ' The value is written into the DataAccess object itself, not into this class, so
                ' anything else using that object sees the new company number. Like the getter,
                ' this needs DataAccess to be assigned first.
                DataAccess.FirmenNr = value
            End Set
        End Property

        Public Property TelerikTheme As String
            Get
                Return _TelerikTheme
            End Get

            Set(value As String)
                _TelerikTheme = value
            End Set
        End Property

        Public Property WinArchivDMSLizenziert As Boolean
            Get
                Return _ArchivDMSLizenziert
            End Get

            Set(value As Boolean)
                _ArchivDMSLizenziert = value
            End Set
        End Property

        Public Property WinArchivDMSPath As String
            Get
                Return _WinArchivDMSPath
            End Get

            Set(value As String)
                _WinArchivDMSPath = value
            End Set
        End Property

        Public Property WinArchivPath As String
            Get
                Return _WinArchivPath
            End Get

            Set(value As String)
                _WinArchivPath = value
            End Set
        End Property

        Public Property VelvelorClientName As String
            Get
                Return _VelvelorClientName
            End Get

            Set(value As String)
                _VelvelorClientName = value
            End Set
        End Property

        Public Property VelvelorDokuPath As String
            Get
                Return _VelvelorDokuPath
            End Get

            Set(value As String)
                _VelvelorDokuPath = value
            End Set
        End Property

        Public Property VelvelorPathClient As String
            Get
                Return _VelvelorPathClient
            End Get

            Set(value As String)
                _VelvelorPathClient = value
            End Set
        End Property

        Public Property VelvelorPathServer As String
            Get
                Return _VelvelorPathServer
            End Get

            Set(value As String)
                _VelvelorPathServer = value
            End Set
        End Property

        Public Property WinLizenzierungPath As String
            Get
                Return _WinLizenzierungPath
            End Get

            Set(value As String)
                _WinLizenzierungPath = value
            End Set
        End Property


    End Class

End Namespace
