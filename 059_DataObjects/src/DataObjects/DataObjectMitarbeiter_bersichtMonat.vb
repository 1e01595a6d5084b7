' Holds one row of plain data: a number, a name and 31 text cells, Tag01 to Tag31.
Namespace DataObjects

    Public Class DataObjectMitarbeiterübersichtMonat

        Property Nummer As String
        Property Name As String

        ''' <summary>
        ''' The class always has 31 slots, and any slot not assigned stays Nothing, so a shorter
        ''' period leaves its last slots empty. Slot numbers are zero-padded to two digits, so slot
        ''' 7 is Tag07.
        ''' </summary>
        Property Tag01 As String
        Property Tag02 As String
        Property Tag03 As String
        Property Tag04 As String
        Property Tag05 As String
        Property Tag06 As String
        Property Tag07 As String
        Property Tag08 As String
        Property Tag09 As String
        Property Tag10 As String
        Property Tag11 As String
        Property Tag12 As String
        Property Tag13 As String
        Property Tag14 As String
        Property Tag15 As String
        Property Tag16 As String
        Property Tag17 As String
        Property Tag18 As String
        Property Tag19 As String
        Property Tag20 As String
        Property Tag21 As String
        Property Tag22 As String
        Property Tag23 As String
        Property Tag24 As String
        Property Tag25 As String
        Property Tag26 As String
        Property Tag27 As String
        Property Tag28 As String
        Property Tag29 As String
        Property Tag30 As String
        Property Tag31 As String

    End Class

End Namespace
