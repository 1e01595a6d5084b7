Namespace Common.VB.Interfaces
''' <summary>
''' Basis für die Speicherung von Einstellungen aller Art.
''' </summary>
Public Interface ISettings
    ''' <summary>
    ''' Liest pstrProperty innerhalb der Sektion pstrSection aus und liefert das Ergebnis im erwarteten Typ.
    ''' </summary>
    ''' <param name="pstrSection">Subgruppe</param>
    ''' <param name="pstrProperty">Name der Einstellung</param>
    ''' <param name="pDataType">Erwarteter Datentyp (muss entsprechend gecastet werden)</param>
    ''' <returns>Wert der Einstellung</returns>
    Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object
    ''' <summary>
    ''' Schreibt beliebige Einstellungen als Object in der gewünschten Struktur pstrSection-pstrProperty weg.
    ''' </summary>
    ''' <param name="pstrSection">Subgruppe, in der der Wert hinterlegt werden soll</param>
    ''' <param name="pstrProperty">Name der Einstellung</param>
    ''' <param name="pValue">Wert der Einstellung (Einzuschreibende Einstellung)</param>
    ''' <remarks>Hiermit sollte die Speicherung jeglicher Einstellung durchgeführt werden</remarks>
    Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object)
End Interface

End Namespace
