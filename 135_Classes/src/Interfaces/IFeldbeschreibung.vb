Namespace Interfaces
''' <summary>
''' Interface für eine Feldbeschreibung in einer Exportdatei
''' </summary>
Public Interface IFeldbeschreibung
#Region "Properties"
    ''' <summary>
    ''' Name des Feldes
    ''' </summary>
    Property Feldname() As String
    ''' <summary>
    ''' Länge des Feldes
    ''' </summary>
    Property Laenge() As Integer
    ''' <summary>
    ''' Maximale Länge des Feldes
    ''' </summary>
    Property MaxLaenge() As Integer
    ''' <summary>
    ''' Nachkommastellen
    ''' </summary>
    Property NKS() As Integer
    ''' <summary>
    ''' Nr. des Feldes
    ''' </summary>
    ''' <remarks>fortlaufend</remarks>
    Property Nr() As Integer
    ''' <summary>
    ''' Typ: AN (Alpha numerisch) oder N (Nummerisch)
    ''' </summary>
    Property Typ() As String
#End Region
End Interface
End Namespace
