Namespace Interfaces
''' <summary>
''' Interface für einen Tabelleninhalt aus einer Datei
''' </summary>
Public Interface ITabelle
#Region "Methods"
    ''' <summary>
    ''' Daten anhand der Felder der Datei anlegen
    ''' </summary>
    ''' <param name="pstrDateiPfad">Der komplette Pfad, wo die Datei eingelesen werden soll</param>
    Sub AusDateiLesen(ByVal pstrDateiPfad As String)
    ''' <summary>
    ''' Daten in Datei schreiben
    ''' </summary>
    ''' <param name="pstrDateiPfad">Der komplette Pfad, wo die Datei geschrieben werden soll</param>
    Sub InDateiSchreiben(ByVal pstrDateiPfad As String)
    ''' <summary>
    ''' Daten aus der Datenbank lesen
    ''' </summary>
    Sub AusDBLesen()
    ''' <summary>
    ''' Daten in die Datenbank schreiben
    ''' </summary>
    Sub InDBSchreiben()
#End Region
End Interface
End Namespace
