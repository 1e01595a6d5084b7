Namespace Classes
    ''' <summary>
    ''' Field description of a Pelsaria record: the DATEV field description (135) under the name the
    ''' Pelsaria tables use.
    ''' </summary>
    Public Class PelsariaFeldbeschreibung
        Inherits DATEVFeldbeschreibung
    End Class
End Namespace
