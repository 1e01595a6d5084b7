' Holds category search criteria as value/flag pairs, each value property followed by a Boolean of
' the same name ending in Suchen. The class has no logic, so flags start False and must be set
' alongside their values.
Option Strict On
Option Explicit On
Option Infer On

Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop
''' <summary>
''' ComClass fixes the COM class, interface and event GUIDs; clients bound to these IDs break if
''' they change.
''' </summary>
<Global.Microsoft.VisualBasic.ComClass("20fa04e1-1d0b-423d-a4dd-f16970f295db", "8ea47284-2f08-4e2f-9870-b5e71fb5ddf6", "fd9ff8f2-d72e-490f-92c3-6169ec174483")>
Public Class KategorieSuchFilter
    Implements IKategorieSuchFilter

    Public Property AdressgruppeCodexID As String _
        Implements IKategorieSuchFilter.AdressgruppeCodexID

    Public Property AdressgruppeCodexIDSuchen As Boolean _
        Implements IKategorieSuchFilter.AdressgruppeCodexIDSuchen

    Public Property Bezeichnung As String _
        Implements IKategorieSuchFilter.Bezeichnung

    Public Property BezeichnungSuchen As Boolean _
        Implements IKategorieSuchFilter.BezeichnungSuchen

    ''' <summary>
    ''' Main and sub category IDs are separate pairs, so either or both can be enabled.
    ''' </summary>
    Public Property HauptkategorieCodexID As String _
        Implements IKategorieSuchFilter.HauptkategorieCodexID

    Public Property HauptkategorieCodexIDSuchen As Boolean _
        Implements IKategorieSuchFilter.HauptkategorieCodexIDSuchen

    ''' <summary>
    ''' For the Boolean pairs here, False is both the default and a settable value. Only the
    ''' matching Suchen flag distinguishes an untouched criterion from an explicit False.
    ''' </summary>
    Public Property IstIntern As Boolean _
        Implements IKategorieSuchFilter.IstIntern

    Public Property IstInternSuchen As Boolean _
        Implements IKategorieSuchFilter.IstInternSuchen

    Public Property IstVorlage As Boolean _
        Implements IKategorieSuchFilter.IstVorlage

    Public Property IstVorlageSuchen As Boolean _
        Implements IKategorieSuchFilter.IstVorlageSuchen

    Public Property NurTextErlaubt As Boolean _
        Implements IKategorieSuchFilter.NurTextErlaubt

    Public Property NurTextErlaubtSuchen As Boolean _
        Implements IKategorieSuchFilter.NurTextErlaubtSuchen

    Public Property UnterkategorieCodexID As String _
        Implements IKategorieSuchFilter.UnterkategorieCodexID

    Public Property UnterkategorieCodexIDSuchen As Boolean _
        Implements IKategorieSuchFilter.UnterkategorieCodexIDSuchen

End Class
End Namespace
