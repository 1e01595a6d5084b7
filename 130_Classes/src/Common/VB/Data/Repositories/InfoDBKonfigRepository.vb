' Shared lookup data for the InfoDB field-configuration repository: a map from configuration
' property names to database columns, built once on first use, plus the database name and a list
' of built-in configurations that is empty unless set.
Imports Common.VB.Classes
Imports System.Collections.ObjectModel

Namespace Common.VB.Data.Repositories

  Public Partial Class InfoDBKonfigRepository

#Region "Private Members"

#Region "Data Access"
    Private _DA As DataAccess
    Private ReadOnly Property DA As DataAccess
      Get
        Return _DA
      End Get
    End Property

#End Region
    Private Shared _DefaultKonfigurationen As Entities.InfoDBKonfig()
    ''' <summary>
    ''' The built-in field configurations (none until set).
    ''' </summary>
    Private Shared ReadOnly Property DefaultKonfigurationen As Entities.InfoDBKonfig()
      Get
        ' When the backing array was never assigned, a new empty array is returned, so callers can
        ' loop over the result without a null check.
        Return If(_DefaultKonfigurationen, New Entities.InfoDBKonfig() {})
      End Get
    End Property

#Region "SQL"

#End Region

#End Region

#Region "Public properties"

    Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
      Get
        ' The map is filled on the first read and reused afterwards. Add throws on a duplicate
        ' key, so each name may be listed only once, and each entry here maps a name to the
        ' identical column name.
        If IsNothing(_DBColumnMapping) Then
          ' Hier wird der Datenbankspeicher der Konfigurations-Properties gemapped
          _DBColumnMapping = New Dictionary(Of String, String)
          With _DBColumnMapping
            .Add("RecordNr", "RecordNr")
            .Add("Bereich", "Bereich")
            .Add("Datenfeld", "Datenfeld")
            .Add("Druckfeld", "Druckfeld")
            .Add("Datentyp", "Datentyp")
            .Add("Auswahlfelder", "Auswahlfelder")
            .Add("Pflichtfeld", "Pflichtfeld")
            .Add("Kopfzeilenfeld", "Kopfzeilenfeld")
            .Add("ReihenfolgeNr", "ReihenfolgeNr")
            .Add("TextzeilenAnzahl", "TextzeilenAnzahl")
            .Add("GeändertWer", "GeändertWer")
            .Add("GeändertWann", "GeändertWann")
            .Add("Gelöscht", "Gelöscht")
            .Add("KonfigurationGUID", "KonfigurationGUID")
          End With
        End If
        Return _DBColumnMapping
      End Get
    End Property
    ''' <summary>
    ''' Starts as Nothing so that the first read of DBColumnMapping builds the map.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
    Public Shared ReadOnly Property DBName As String
      Get
        Return "InfoDB"
      End Get
    End Property

#End Region

  End Class

End Namespace
