''' <summary>
''' Converts between single-letter address codes and EnumAdressArt values, in both directions.
''' GetAdressArt upper-cases the code first, so "k" and "K" both give Kunde. Any unknown code,
''' including "M", falls to Manuell. GetAdressKuerzel maps any enum value it does not list to "M",
''' so Manuell round-trips through "M". A Nothing code makes ToUpper throw. An empty string gives
''' Manuell.
''' </summary>
Module GlobalConsts

#Region "Project constants"
    Public Const KZLMANUE As String = "M"
    Public Const KZLKUNDE As String = "K"
    Public Const KZLLIEFE As String = "L"
    Public Const KZLARCHI As String = "A"
    Public Const KZLINTER As String = "I"
    Public Const KZLSONST As String = "S"
#End Region

#Region "Helper methods"
    Public Function GetAdressArt(pstrAdressKuerzel As String) As EnumAdressArt
        Dim enuAdressArt As EnumAdressArt = EnumAdressArt.Manuell

        Select Case pstrAdressKuerzel.ToUpper
            Case KZLKUNDE
                enuAdressArt = EnumAdressArt.Kunde
            Case KZLINTER
                enuAdressArt = EnumAdressArt.Interessent
            Case KZLLIEFE
                enuAdressArt = EnumAdressArt.Lieferant
            Case KZLARCHI
                enuAdressArt = EnumAdressArt.Architekt
            Case KZLSONST
                enuAdressArt = EnumAdressArt.Sonstige

            Case Else
                enuAdressArt = EnumAdressArt.Manuell
        End Select

        Return enuAdressArt
    End Function
    Public Function GetAdressKuerzel(penuAdressArt As EnumAdressArt) As String
        Dim strAdressKuerzel As String = KZLMANUE

        Select Case penuAdressArt
            Case EnumAdressArt.Kunde
                strAdressKuerzel = KZLKUNDE
            Case EnumAdressArt.Interessent
                strAdressKuerzel = KZLINTER
            Case EnumAdressArt.Lieferant
                strAdressKuerzel = KZLLIEFE
            Case EnumAdressArt.Architekt
                strAdressKuerzel = KZLARCHI
            Case EnumAdressArt.Sonstige
                strAdressKuerzel = KZLSONST

            Case Else
                strAdressKuerzel = KZLMANUE
        End Select

        Return strAdressKuerzel
    End Function

#End Region
End Module
