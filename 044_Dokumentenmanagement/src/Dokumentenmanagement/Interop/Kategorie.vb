' Describes one document category for COM callers as plain properties with no logic. KategorieGUID
' and KategorieID are separate identifiers. ElternKategorieID is a String reference rather than an
' object, so building a tree is left to the caller.
Option Strict On
Option Explicit On
Option Infer On

Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
<System.Runtime.InteropServices.ComVisible(True)>
<Microsoft.VisualBasic.ComClass("ecab6cad-455e-4c93-bf8c-0a8f211b39b4", "1a2c0c92-32e4-46e9-8fcc-66743c82e29a", "c8890bb2-678f-45e7-b339-5cd84ff3533e")>
Public Class Kategorie
    Implements IKategorie

    ''' <summary>
    ''' A single String even though the name is plural; nothing here splits or validates it.
    ''' </summary>
    Public Property AdressgruppenCodexIDs As String _
        Implements IKategorie.AdressgruppenCodexIDs

    Public Property Bezeichnung As String _
        Implements IKategorie.Bezeichnung

    Public Property ElternKategorieID As String _
        Implements IKategorie.ElternKategorieID

    Public Property IstIntern As Boolean _
        Implements IKategorie.IstIntern

    Public Property IstVorlage As Boolean _
        Implements IKategorie.IstVorlage

    Public Property KategorieGUID As String _
        Implements IKategorie.KategorieGUID

    ''' <summary>
    ''' "CODEX-Wert" der Kategorie laut CODEX_BA2
    ''' </summary>
    Public Property KategorieID As String _
        Implements IKategorie.KategorieID

    Public Property NurTextErlaubt As Boolean _
        Implements IKategorie.NurTextErlaubt

End Class
End Namespace
