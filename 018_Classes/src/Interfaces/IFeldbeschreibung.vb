' Describes one field through its number, name, type text, two length values and NKS.
Namespace Interfaces
    Public Interface IFeldbeschreibung
        Property Nr() As Integer
        Property Feldname() As String
        Property Typ() As String
        Property Laenge() As Integer
        Property MaxLaenge() As Integer
        Property NKS() As Integer


    End Interface
End Namespace
