' Holds one row of plain data: a number, a name and three blocks of 31 text cells each, 93 cells
' in all. The blocks carry the prefixes M1, M2 and M3 and repeat the slot layout of
' DataObjectMitarbeiterübersichtMonat. The class neither inherits from nor refers to that type, so
' a change to one layout is not carried over to the other. All cells are plain strings with no
' logic or conversion, and any unassigned cell stays Nothing.
Namespace DataObjects

    Public Class DataObjectMitarbeiterübersichtQuartal


        Property Nummer As String
        Property Name As String

        ''' <summary>
        ''' Cell names join the block prefix and a two-digit slot number, so slot 9 of the first
        ''' block is M1_Tag09. Code that builds these names as text must keep the zero padding.
        ''' </summary>
        Property M1_Tag01 As String
        Property M1_Tag02 As String
        Property M1_Tag03 As String
        Property M1_Tag04 As String
        Property M1_Tag05 As String
        Property M1_Tag06 As String
        Property M1_Tag07 As String
        Property M1_Tag08 As String
        Property M1_Tag09 As String
        Property M1_Tag10 As String
        Property M1_Tag11 As String
        Property M1_Tag12 As String
        Property M1_Tag13 As String
        Property M1_Tag14 As String
        Property M1_Tag15 As String
        Property M1_Tag16 As String
        Property M1_Tag17 As String
        Property M1_Tag18 As String
        Property M1_Tag19 As String
        Property M1_Tag20 As String
        Property M1_Tag21 As String
        Property M1_Tag22 As String
        Property M1_Tag23 As String
        Property M1_Tag24 As String
        Property M1_Tag25 As String
        Property M1_Tag26 As String
        Property M1_Tag27 As String
        Property M1_Tag28 As String
        ''' <summary>
        ''' Slots 29 to 31 exist in every block even where a period has fewer days, and a caller
        ''' that fills fewer slots leaves the rest as Nothing.
        ''' </summary>
        Property M1_Tag29 As String
        Property M1_Tag30 As String
        Property M1_Tag31 As String


        ''' <summary>
        ''' The second block uses the same 31-slot layout, so slot 5 here is M2_Tag05.
        ''' </summary>
        Property M2_Tag01 As String
        Property M2_Tag02 As String
        Property M2_Tag03 As String
        Property M2_Tag04 As String
        Property M2_Tag05 As String
        Property M2_Tag06 As String
        Property M2_Tag07 As String
        Property M2_Tag08 As String
        Property M2_Tag09 As String
        Property M2_Tag10 As String
        Property M2_Tag11 As String
        Property M2_Tag12 As String
        Property M2_Tag13 As String
        Property M2_Tag14 As String
        Property M2_Tag15 As String
        Property M2_Tag16 As String
        Property M2_Tag17 As String
        Property M2_Tag18 As String
        Property M2_Tag19 As String
        Property M2_Tag20 As String
        Property M2_Tag21 As String
        Property M2_Tag22 As String
        Property M2_Tag23 As String
        Property M2_Tag24 As String
        Property M2_Tag25 As String
        Property M2_Tag26 As String
        Property M2_Tag27 As String
        Property M2_Tag28 As String
        Property M2_Tag29 As String
        Property M2_Tag30 As String
        Property M2_Tag31 As String


        ''' <summary>
        ''' This third block is the last, and no fourth block exists, so data for more than three
        ''' blocks cannot fit in one row.
        ''' </summary>
        Property M3_Tag01 As String
        Property M3_Tag02 As String
        Property M3_Tag03 As String
        Property M3_Tag04 As String
        Property M3_Tag05 As String
        Property M3_Tag06 As String
        Property M3_Tag07 As String
        Property M3_Tag08 As String
        Property M3_Tag09 As String
        Property M3_Tag10 As String
        Property M3_Tag11 As String
        Property M3_Tag12 As String
        Property M3_Tag13 As String
        Property M3_Tag14 As String
        Property M3_Tag15 As String
        Property M3_Tag16 As String
        Property M3_Tag17 As String
        Property M3_Tag18 As String
        Property M3_Tag19 As String
        Property M3_Tag20 As String
        Property M3_Tag21 As String
        Property M3_Tag22 As String
        Property M3_Tag23 As String
        Property M3_Tag24 As String
        Property M3_Tag25 As String
        Property M3_Tag26 As String
        Property M3_Tag27 As String
        Property M3_Tag28 As String
        Property M3_Tag29 As String
        Property M3_Tag30 As String
        Property M3_Tag31 As String

    End Class

End Namespace
