''' <summary>
''' Friend keeps these constants inside this assembly. Callers there can use them without the module
''' name.
''' </summary>
Friend Module Konstanten
    ''' <summary>
    ''' nach diesem Stichtag wird der Gerüstberechnung ein neues, günstigeres Gerüst verwendet. Vorher Goliath
    ''' </summary>
    Public Const GERÜST_DAUER_STICHTAG As Integer = 28

#Region "TypAuftraggeber Konstanten"
    Public Const TYP_KUNDE As String = "K"
    Public Const TYP_INTERESSENT As String = "I"
    Public Const TYP_MANUELL As String = "M"
#End Region


#Region "Farben aus den Access Einstellungen"
    ''' <summary>
    ''' These are names of setting entries, not colour values.
    ''' </summary>
    Public Const BAUPHASE_COLOR As String = "BauphaseColor"
    Public Const BAUPHASE_ABGESCHLOSSEN_COLOR As String = "BauphaseAbgeschlossenColor"
    Public Const REPARATUR_COLOR As String = "ReparaturColor"
    Public Const GERÄTE_COLOR As String = "GeräteColor"
    Public Const BAUPHASE_PROJEKTKALENDER_COLOR As String = "BauphaseProjektkalenderColor"
#End Region

#Region "Allgemeine Konstanten"
    Public Const KENNZEICHEN_GERÄT_URL As String = "[G]"
    Public Const KOLONNE_OHNE_ZUORDNUNG As String = "" '(früher SAPSF)
    ' muss leer bleiben, da sich die Konstante auf GANTT_KOLONNE bezieht
#End Region

#Region "Projektmappenübergreifende Konstanten, die mit Formularen zusammenhängen"
    ''' <summary>
    ''' These are parameter keys, so the sender and the receiving form must use the same spelling.
    ''' </summary>
    Public Const PARA_SQL_SERVER As String = "SQLServer"
    Public Const PARA_SQL_USER As String = "SQLUser"
    Public Const PARA_SQL_PASSWORT As String = "SQLPasswort"
    Public Const PARA_PRJ_NR As String = "PrjNr"
    Public Const PARA_PRJ_ART As String = "Projektart"
    Public Const PARA_BAULEITER_PERS_NR As String = "BauleiterPersNr"
    Public Const PARA_MITARBEITER As String = "Mitarbeiter"
    Public Const PARA_INFOBOARD As String = "Infoboard"
    Public Const MEHRFACHZUORDNUNG As String = "InvalidResource"

#End Region


    Public Const PROJEKTNR_STANDARD As String = "99999999"

    ''' <summary>
    ''' Includes the trailing equals sign, so the database name follows directly in the connection
    ''' string.
    ''' </summary>
    Public Const INITIAL_CATALOG As String = "initial catalog="

    ''' <summary>
    ''' Kolonnenaktion: vollständig neue Kolonne wird geschaffen
    ''' </summary>
    Public Const KOLONNE_AKTION_ADD As Integer = 1

    ''' <summary>
    ''' Kolonnenaktion: Kolonne existiert bereits und wird damit zusammengeführt
    ''' </summary>
    Public Const KOLONNE_AKTION_MOVE As Integer = 2

    ''' <summary>
    ''' This is the upper limit in days for one construction phase.
    ''' </summary>
    Public Const MAX_DAYS_BAUPHASE As Integer = 365
End Module

''' <summary>
''' Undefined = 0 is the value when no database type has been set.
''' </summary>
Public Enum EnumDBType
    Undefined = 0
    SQL = 1
    JET = 2
End Enum

''' <summary>
''' With no explicit values, Standard is 0 and Projektart is 1.
''' </summary>
Public Enum AnsichtTyp
    Standard ' History
    Projektart ' Projekt Art
End Enum
