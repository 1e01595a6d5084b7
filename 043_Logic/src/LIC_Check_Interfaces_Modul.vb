Namespace LIC_Check_Interfaces
    ''' <summary>
    ''' Module numbers of the licence modules, as ILizenzierung.IstModulAktiviert takes them (043 GoBD casts
    ''' 109 to it). Written from that caller and kept in 043, its only user (in 083 it would clash with Common.VB.Classes.Modul, which 033 imports beside it); the numbers are those of Common.VB.Classes.EnumModul.
    ''' </summary>
    Public Enum Modul As Integer
        VelveLor = 100
        GoBD = 109
    End Enum
End Namespace
