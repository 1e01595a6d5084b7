' Two-member choice, with Download as 0 and Import as 1.
Namespace Common.VB.Data.Entities

    Public Enum EnumZeitwertTabelle
        Download
        Import
    End Enum

End Namespace
