''' <summary>
''' Result codes of the synchronisation and catalogue actions; they become the program's exit code (the catalogue codes
''' 13000 to 13004 and the synchronisation codes 6000 and 9999 as ControlFunctions reads them).
''' </summary>
Public Enum Returncode
    SynchronisierungErfolgreich = 6000
    SynchronisierungFailed = 6009
    KatalogImportErfolgreich = 13000
    KatalogXmlDateiNichtGefunden = 13001
    KatalogXmlNichtLesbar = 13002
    KatalogImportFailed = 13003
    KatalogImportDbNichtGefunden = 13004
    GpsKeinNetz = 9999
End Enum

''' <summary>
''' Kind of a document handed over by DOKUTYP (Dokument.Typ; 0 = none).
''' </summary>
Public Enum enumDokumentTyp
    Arbeitsauftrag = 1
    Angebot = 2
    Bautagebuch = 3
End Enum
