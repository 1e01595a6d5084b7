Namespace LIC_Check_Interfaces
    ''' <summary>
    ''' Module numbers of the company licences, for ILizenzierung.IstModulAktiviert (WinArchivDMS: module 1500).
    ''' </summary>
    Public Enum EnumMandantenModule
        WinArchivDMS = 1500
    End Enum
End Namespace
