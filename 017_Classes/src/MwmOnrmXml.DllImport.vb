''' <summary>
''' P/Invoke declarations for MwmOnrmXml.dll, all Cdecl with Unicode strings. The handle from
''' ImpInit is passed to every later call and released with ImpClose, then ImpDeinit.
''' </summary>
Module MwmOnrmXml

    ''ÖNORM Expandierung XML-Version


    'MwmOnrmXml-Header
    '	Strukturdeklarationen
    '	Funktionen


    ''' <summary>
    ''' Beinhaltet die Durch alle OeNom-Utilitys(i.e   ONB) benötigten Header
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure MwmOnrmXmlHeader

        Dim szBetrBez As String
        Dim lngBetrNr As Integer
        Dim lngEDVNr As Integer
        Dim strKopf_1 As String
        Dim strKopf_2 As String
        Dim strKopf_3 As String
        Dim strKopf_4 As String
        Dim strKopf_5 As String
        Dim strKopf_6 As String
        Dim strKopf_7 As String
        Dim strKopf_8 As String
        Dim strBestellOz As String
        Dim dtmDatum As Date
        Dim lngUntergewerk As Integer
        Dim szWkArt As String

    End Structure

    ''' <summary>
    ''' Values of MwmOnrmXmlPosition.wType. The import code tests the same numbers as literals, so
    ''' the two must stay in step.
    ''' </summary>
    Public Enum ONORM_POSTYPE

        ONORM_TYPE_DUMMY = 0
        ONORM_TYPE_LV = 1
        ONORM_TYPE_HG = 2
        ONORM_TYPE_OG = 3
        ONORM_TYPE_LG = 4
        ONORM_TYPE_ULG = 5
        ''' <summary>
        ''' Labelled UNGETEILTEPOS by XMLPosTypToString and treated like types 8 and 9 on import.
        ''' </summary>
        ONORM_TYPE_GP = 6
        ONORM_TYPE_GRTXT = 7
        ''' <summary>
        ''' A type-8 entry takes the text of the nearest preceding type-7 entry as its base text.
        ''' </summary>
        ONORM_TYPE_FOLGEPOSTEXT = 8
        ONORM_TYPE_POS = 9
        ONORM_STYPE_END = 10

    End Enum

    ''' <summary>
    ''' Values of wPosArt. The value 0 is not listed here but still occurs: the import treats it as
    ''' a standard position and hides its number.
    ''' </summary>
    Public Enum ONORM_POSART
        ONORM_POSART_NORM = 1
        ONORM_POSART_NORM_TEIL = 2
        ONORM_POSART_WAHL = 3
        ONORM_POSART_EVENTUAL = 4
        ONORM_POSART_END = 5
    End Enum
    ''' <summary>
    ''' Levels 1 to 6 use the same numbers as the matching ONORM_POSTYPE values.
    ''' </summary>
    Public Enum ONORM_OZLEVEL
        ONORM_LEVEL_RAW = 0
        ONORM_LEVEL_LV = 1
        ONORM_LEVEL_HG = 2
        ONORM_LEVEL_OG = 3
        ONORM_LEVEL_LG = 4
        ONORM_LEVEL_ULG = 5
        ONORM_LEVEL_GP = 6
    End Enum

    ''' <summary>
    ''' Filled by MwmOnrmXmlImpPos for each entry. Being passed by reference with sequential layout,
    ''' its field order and types must match the native structure.
    ''' </summary>
    Public Structure MwmOnrmXmlPosition
        Dim wType As Integer
        Dim wPosArt As Integer                'Art der Position als exklusiver Enumwert, ONORM_POSART
        Dim szOz As String                    'Langes OZ
        Dim szOzFormatted As String           'formatiertes OZ, sofern nur einzelnes OZ gefragt
        ''' <summary>
        ''' Use dftVal only when bNotEmpty is nonzero.
        ''' </summary>
        Dim dblLvMenge As MwmOnrmXml.MWMDOUBLEEMPTY 'Mengenangaben im LV
        ''' <summary>
        ''' The import takes only dblGesamt from this value, as the unit price.
        ''' </summary>
        Dim btgEP As MwmOnrmXml.MWMBETRAG 'Einheitspreisangaben im LV
        Dim dblGP As MwmOnrmXml.MWMDOUBLEEMPTY    'Gesamtpreis
        Dim blOnorm As Boolean   'F für eine Original Oenorm Position
        Dim szKurzText As String              'Kurztext
        Dim szEinheit As String               'Einheit
        Dim szSTichWort As String             'Stichwort-Text
        Dim FinalNr As Integer                'Nr. intern zum Aussortieren von Gewerks Inforamtionen
        Dim MainNr As Integer                 'Nr. zur Zuordnung in BBComponent
        Dim Level As Integer                 'Position in der Gliederung
        Dim Data As Integer
    End Structure

    Public Enum MWMONRMXML_OZTYPES

        MWMONRMXML_OZ_NONE = 0
        MWMONRMXML_OZ_GLOBALIZE = 1
        MWMONRMXML_OZ_ISTOZ = 2


    End Enum

    Public Enum MWMONRMXML_OZFORMATS

        MWMONRMXML_OZ_NONE = 0
        MWMONRMXML_OZ_ONRM = 1
        MWMONRMXML_OZ_INTERNAL = 2
        MWMONRMXML_OZ_GLOBALIZE = 3

    End Enum


    Public Structure MwmOnrmXmlOz

        Dim lngType As Integer
        Dim lngPart1 As Integer
        Dim lngPart2 As Integer
        Dim lngPart3 As Integer
        Dim lngPart4 As Integer
        Dim lngPart5 As Integer

    End Structure

    ''' <summary>
    ''' Filled by ImpGetError; szText becomes part of the message shown to the caller.
    ''' </summary>
    Structure MwmOnrmXmlError
        Dim lngErr As Integer
        Dim szText As String
    End Structure


    'Job Records der OENORMTEXT Records
    Structure OENORMTEXT
        ''' <summary>
        ''' Buffer for ImpGetText. After each call, sText holds only the chunk just fetched, which
        ''' the caller appends.
        ''' </summary>
        Dim lTxtArt As Integer
        Dim dblMenge As Double
        Dim dblEp As Double
        Dim dblGp As Double
        Dim lOzLev As Integer
        Dim lOzNr As Integer
        Dim lPosNr As Integer
        Dim sKzText As String
        Dim sEinheit As String
        Dim sStichwort As String
        Dim sText As String
        Dim sTextLen As Integer
        Dim sTextPosLen As Integer
        Dim lPosTyp As Integer
        Dim lOneLine As Integer
        Dim sTitel As String
        Dim sStammText As Integer
        Dim sOzText As String
    End Structure


    Structure OeNormXmlText

        Dim ftxtArt As Integer
        Dim dblMenge As Double
        Dim dblEp As Double
        Dim dblGP As Double
        Dim OzLev As Integer
        Dim ozNr As Integer
        Dim PosNr As Integer
        Dim szKurzText As String
        Dim szEinheit As String
        Dim szStichwort As String
        Dim szText() As String
        Dim szTextLen As Integer
        Dim szTextPosLen As Integer
        Dim PosTyp As Integer
        Dim OneLine As Integer
        Dim szTitel As String
        Dim szStammText As Integer
    End Structure

    Public Structure MWMBETRAG
        ''Objekt um Beträge numerisch darzustellen Bz=198,34
        '
        Dim dblGesamt As MwmOnrmXml.MWMDOUBLEEMPTY
        Dim DblPrefix As MwmOnrmXml.MWMDOUBLEEMPTY
        Dim DblTB1 As MwmOnrmXml.MWMDOUBLEEMPTY
        Dim DblPostfix1 As MwmOnrmXml.MWMDOUBLEEMPTY
        Dim DblPostfix2 As MwmOnrmXml.MWMDOUBLEEMPTY
        Dim dblProzent As MwmOnrmXml.MWMDOUBLEEMPTY
    End Structure

    ''' <summary>
    ''' A double with an emptiness flag; dftVal carries no value when bNotEmpty is 0.
    ''' </summary>
    Public Structure MWMDOUBLEEMPTY

        Dim dftVal As Double 'Wert
        Dim bNotEmpty As Integer  '=0 Wert Leer >0 Wert enthalten

    End Structure
    'Flags die bestimmen welcher Text zurückgegeben wird
    '
    'Die Anzahl der 0en in der ersten Gruppe nach der 1 bestimmt den oberen Teil des Rückgabe Wertes
    'der Rest ist der Untere
    '
    'Die Untereinheit kann z.B. auch ein Stützungswert sein der  bei der Sortierung als Trennzeichen
    'verwendet wird

    Public Structure Ozt

        Dim cMode As Integer
        Dim SubMode As Integer
        Dim sep As Integer

    End Structure

    '**************************************************
    'Funktionen
    '**************************************************
    '
    '//ONR-Datei importieren
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpInit", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpInit(ByRef pstrHandle As Integer, ByRef szRegKey As String, ByRef tErr As MwmOnrmXmlError) As Boolean
    End Function

    ''' <summary>
    ''' Called after ImpClose. The handle is passed by value here, unlike ImpInit, which writes it
    ''' back.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpDeinit", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpDeinit(ByVal hOnrm As Integer) As Boolean
    End Function
    '
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpTestFile", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpTestFile(ByVal hOnrm As Integer, ByRef szPath As String) As Boolean
    End Function

    '//importdatei öffnen
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpOpen", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpOpen(ByVal hOnrm As Integer, ByRef pstrPath As String) As Boolean
    End Function

    '//Aufruf um Positionen aus der Datei zu erhalten
    '//Wenn 1 zurück erfolgreich 0 fehlschlag hinweis auf Fehler dann ggf auslesen
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpPos", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpPos(ByVal hOnrm As Integer, ByRef pos As MwmOnrmXmlPosition) As Boolean
    End Function

    '//Positionstext abrufen
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpGetText", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpGetText(ByVal hOnrm As Integer, ByVal iDataID As Integer, ByRef pszText As OENORMTEXT, ByVal uiLen As Integer, ByVal uiOffset As Integer) As Integer
    End Function

    '//Bei Aufruf entweder von ImpOpen, oder ImpPos
    '//liefert den zuletzt aufgetretenen Fehler
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpGetError", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpGetError(ByVal hOnrm As Integer, ByRef pError As MwmOnrmXmlError) As Boolean
    End Function

    '//Header, erhält nach Aufruf von ImpOpen den Kopfinhalt zurück
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpHeader", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpHeader(ByVal hOnrm As Integer, ByRef pKopf As MwmOnrmXmlHeader) As Boolean
    End Function

    '//Speicherstelle wieder freigeben, spätestens am Ende vor dem Exit-Ereignis ausführen
    '//Optimalerweise beim Anwendungsexit
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpClose", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlImpClose(ByVal hOnrm As Integer) As Boolean
    End Function
    '
    '//**************************************************
    '//Exportfunktionen
    '//**************************************************
    '//
    '//ONR-Datei exportieren

    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlExpInit", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlExpInit(ByRef pstrHandle As Integer, ByVal szRegKey As String, ByRef tErr As MwmOnrmXmlError) As Boolean
    End Function

    ''' <summary>
    ''' ExpInit takes szRegKey ByVal while ImpInit takes it ByRef. These marshal differently, so any
    ''' change must follow the native signature.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlExpDeinit", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlExpDeinit(ByVal hOnrm As Integer) As Boolean
    End Function

    '//ONR-Datei öffnen
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlExpOpen", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlExpOpen(ByVal hOnrm As Integer, ByRef pstrPath As String) As Boolean
    End Function

    '//Mit dieser Funktion wird der Header der XML-Datei festgelegt.
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlExpHeader", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlExpHeader(ByVal hOnrm As Integer, ByRef pKopf As MwmOnrmXmlHeader) As Boolean
    End Function

    '//Positionen in XML-Datei schreiben
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlExpPos", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlExpPos(ByVal hOnrm As Integer, ByRef pPos As MwmOnrmXmlPosition) As Boolean
    End Function

    '//Bei Aufruf von MwmOnrmXmlExpInit bin empfangsbereit sein. Soll ein Fehler aufgetreten sein,
    '//mit dieser Routine abrufen.
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlExpGetError", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlExpGetError(ByVal hOnrm As Integer, ByRef pError As MwmOnrmXmlError) As Boolean
    End Function

    '//Speicherstelle wieder freigeben, spätestens am Ende vor dem Exit-Ereignis ausführen
    '//Optimalerweise beim Anwendungsexit
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlExpClose", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)> _
    Public Function MwmOnrmXmlExpClose(ByVal hOnrm As Integer) As Boolean
    End Function


    ''' <summary>
    ''' OenormText resolves to OENORMTEXT because names are case-insensitive.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("MwmOnrmXml.dll", EntryPoint:="MwmOnrmXmlImpText", CharSet:=Runtime.InteropServices.CharSet.Unicode, CallingConvention:=Runtime.InteropServices.CallingConvention.Cdecl)>
    Public Function MwmOnrmXmlImpText(ByVal hOnrm As Integer, ByVal iDataID As Integer, ByRef pText As OenormText) As Boolean
    End Function

End Module
