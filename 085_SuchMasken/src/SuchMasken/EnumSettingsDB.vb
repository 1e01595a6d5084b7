Imports System.Runtime.InteropServices

Namespace SuchMasken

#Region " Interfaces "

#End Region ' Interfaces

#Region " Classes "


#Region " Extensions "

#End Region ' Extensions

#End Region ' Classes

#Region " Enumerations "

    ''' <summary>
    ''' This enum is visible to COM clients, so its numeric values must stay unchanged.
    ''' </summary>
    <ComVisible(True)>
    Public Enum EnumSettingsDB
        None = 0
        PhotoAppSychro = 1
        WinArchiv = 2
        WinBZP = 3
        Velvelor = 4
        WinPlaner = 5
        WinTelefonie = 6
        OP = 7
        WinArchivDMS = 8
        ' the name ProfiBuchen (090) uses for the OP settings database
        OpenProdBasic = OP
        SASIEXT = 9
    End Enum

#End Region ' Enumerations

End Namespace
