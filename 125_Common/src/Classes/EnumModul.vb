' Declares the numeric module identifiers, with Unbekannt as the zero value, and exposes them to
' COM. Apart from that attribute, the file holds only values and no logic.
Namespace Classes

    ''' <summary>
    ''' ComVisible lets COM clients see these members as plain numbers, so renumbering a member
    ''' changes the value those clients receive.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Enum EnumModul
        ''' <summary>
        ''' Zero is the default of any EnumModul field or variable that is never assigned, so unset
        ''' values read as Unbekannt.
        ''' </summary>
        Unbekannt = 0

        ''' <summary>
        ''' Main modules sit on multiples of 100, and their add-ons take the numbers after them, as
        ''' 101 to 125 follow VelveLor.
        ''' </summary>
        VelveLor = 100

        ProjektHolzliste = 101
        VelveLorStandard = 102
        Outlook = 103
        VariantenRechnung = 104
        OeNorm = 105
        BRZSchnittstelle = 106
        WinCAD3DImport = 107
        GBG = 108
        GoBD = 109
        GAEB = 110
        Akkordlohn = 111
        WinZeit = 112
        CaldeCalc = 113
        ChefInfoSystem = 114
        CodexApp = 115
        Immo = 116
        TelBuchCD = 117
        TomTomWebfleet = 118
        DiTime = 119
        LANNOVEL = 120
        AusschreibenDE = 121
        WinAusbau = 122
        Rapport = 123
        Mareon = 124
        LeistungenDach = 125

        WinBZP = 200

        WinPlaner = 300
        ''' <summary>
        ''' Under the hundreds scheme, 301 \ 100 = 3 places ProjektStundenNachweis under WinPlaner
        ''' (300).
        ''' </summary>
        ProjektStundenNachweis = 301

        WinArchiv = 400

        WinOpos = 500
        ''' <summary>
        ''' 501 and 502 follow WinOpos (500), so 502 \ 100 * 100 = 500 maps DATEV back to its main
        ''' module.
        ''' </summary>
        Budgetplanung = 501
        DATEV = 502

        WinJournal = 600

        WinMemo = 700

        WordMakro = 800

        WinTelefonie = 900

        WinFotoPlus = 1000

        WinControl = 1100

        WinMail = 1200

        WinBarcode = 1300

        WinTelefoniePlus = 1400

        WinArchivDMS = 1500


    End Enum

End Namespace
