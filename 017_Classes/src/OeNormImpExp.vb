' Reads an ÖNORM A 2063 XML bill of quantities through the native MwmOnrmXml import functions and
' stores its entries as project positions in the database. OeNormXMLDatei owns the library handle
' and calls it in a fixed order: init, test file, open, header, positions, close, deinit.
' OeNormXMLKopf reads the header, and OeNormXMLPositionen reads entries one by one into
' OeNormXMLPos objects linked forward and back. OeNormImpExp.ImportToDB drives the import: it
' turns each entry into one or two Projek_Position2 rows, putting a preceding Grundtext in front
' of its Folgepos entries. It then replaces the variant's existing rows.
Imports System.Text

Class OeNormImpExp
#Region "Import"
    ''' <summary>
    ''' Returns True only when every step finishes; otherwise prefstrErrMsg names the step last
    ''' stored in strAction, followed by the details. Exceptions are caught and reported the same
    ''' way, so the caller only has to check the result.
    ''' </summary>
    Public Shared Function ImportToDB(ByVal pDA As Common.Classes.DataAccess, ByVal pstrTempDBName As String, ByVal pstrLVDateiPfad As String, ByVal pstrPrjNr As String, ByVal pintVariantenNr As Integer, ByRef prefstrErrMsg As String) As Boolean
        Dim blnErg As Boolean = False

        Dim strAction As String = ""

        blnErg = False

        Try
            ' ÖNORM-Datei lesen
            Dim objLVDatei As New OeNormXMLDatei
            Dim strMeldung As String = ""

            strAction = "Datei-Einlesen"

            ' The file is read and converted before the database is touched, so a bad file leaves
            ' the project unchanged.
            If objLVDatei.DateiEinlesen(pstrLVDateiPfad, strMeldung) = False Then
                prefstrErrMsg = "Fehler beim " & strAction & "." & vbCrLf & "Dateipfad: " & pstrLVDateiPfad & vbCrLf
                prefstrErrMsg = prefstrErrMsg & strMeldung
                Exit Try
            End If

            strAction = "Einlesen der Positionen"

            Dim arrPositionen = XMLPositionenToDBPositionen(objLVDatei.Positionen)

            strAction = "Generieren der Lfd. Nr."
            ' Numbers every row from 1 in file order, including the extra text rows that
            ' XMLPosToDBPositionen adds, so three rows get LfdNr 1, 2 and 3.
            For i As Integer = 0 To arrPositionen.Count - 1
                arrPositionen(i).LfdNr = i + 1
            Next


            ' Einlesen der Projekt-Kopfdaten
            '-------------------------------------------------------------------------
            strAction = "Einlesen der Projekt-Daten"

            Dim objProjekt As New Classes.DataClasses.Vormaske

            ' The project must already exist; this read comes before any write, so a missing
            ' project also leaves the database unchanged.
            If objProjekt.ReadFromDB(pDA, pstrPrjNr, False) = False Then
                prefstrErrMsg = "Fehler beim " & strAction & "." & vbCrLf & _
                        "Das Projekt '" & pstrPrjNr & "' konnte nicht eingelesen werden."
                Exit Try
            End If

            strAction = "Aktualisieren der Projekt-Daten"

            ' Only the file name is stored, without its directory.
            objProjekt.GAEBIMPOFile = System.IO.Path.GetFileName(pstrLVDateiPfad)
            objProjekt.AutoNr = False

            objProjekt.UpdateInDB(pDA)


            ' Vorhandene Positionen löschen
            '-------------------------------------------------------------------------
            strAction = "Löschen vorheriger Positionen aus der Datenbank"

            ' Existing rows for this project and variant in pstrTempDBName are removed first, so a
            ' repeated import replaces the rows instead of adding to them.
            Classes.DataClasses.Projek_Position2.DeletePositionenByPrjNr(pDA, pstrPrjNr, pintVariantenNr, pstrTempDBName)

            ' Einfügen der Positionen in die SQL-DB
            '-------------------------------------------------------------------------
            strAction = "Einfügen der Positionen in die Datenbank"

            ' Each row receives the project number, the variant and the project's Fremd-,
            ' Material- and Lohngruppe; Herkunft is set to 6 for every imported row.
            For Each objPosition In arrPositionen
                objPosition.PrjNr = pstrPrjNr
                objPosition.Variante = pintVariantenNr

                objPosition.Herkunft = 6

                objPosition.Fremdgruppe = objProjekt.Fremdgruppe
                objPosition.Materialgruppe = objProjekt.Materialgruppe
                objPosition.Lohngruppe = objProjekt.Lohngruppe

                objPosition.InsertToDB(pDA, pstrTempDBName)
            Next

            blnErg = True

        Catch ex As Exception
            prefstrErrMsg = "Fehler beim " & strAction & "." & vbCrLf & Common.Classes.ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return blnErg
    End Function


    ''' <summary>
    ''' Maps an entry's wType to a database position type. LV, Grundtext and any unlisted type stay
    ''' POSITION_LEER, and the caller skips those entries.
    ''' </summary>
    Private Shared Function GetDBPosArt(ByVal pMwmOnrmXmlPos As MwmOnrmXmlPosition) As Classes.DataClasses.Projek_Position2.EnumPositionArt
        Dim enumPositionArt As Classes.DataClasses.Projek_Position2.EnumPositionArt = Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_LEER


        Select Case pMwmOnrmXmlPos.wType
            Case MWMONRMXML_TYP_LV
                ' ONORM_TYPE_LV
            Case MWMONRMXML_TYP_HG
                enumPositionArt = Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_GEWERK
            Case MWMONRMXML_TYP_OG
                enumPositionArt = Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_LOS
            Case MWMONRMXML_TYP_LG
                enumPositionArt = Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_TITEL
            Case MWMONRMXML_TYP_ULG
                enumPositionArt = Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_KURZTEXT
            Case MWMONRMXML_TYP_GRUNDTEXT
                ' ONORM_TYPE_GRTXT
            Case MWMONRMXML_TYP_UNGETEILTEPOS, MWMONRMXML_TYP_FOLGEPOS, MWMONRMXML_TYP_POS
                ' The three position types share one rule: wPosArt 0 gives POSITION_STANDARD, and
                ' any other value gives POSITION_KALKULATION.
                enumPositionArt = If(pMwmOnrmXmlPos.wPosArt = 0, Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_STANDARD, Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_KALKULATION)
        End Select

        Return enumPositionArt
    End Function


    ''' <summary>
    ''' Maps wPosArt to a subtype: 3 gives POSITION_ALTERNATIV, 4 gives POSITION_EVENTUAL, and 0, 1,
    ''' 2 and any other value give POSITION_NORMAL.
    ''' </summary>
    Private Shared Function GetDBPosUnterart(ByVal pMwmOnrmXmlPos As MwmOnrmXmlPosition) As Classes.DataClasses.Projek_Position2.EnumPositionUnterart
        Dim enumPositionUnterart As Classes.DataClasses.Projek_Position2.EnumPositionUnterart = Classes.DataClasses.Projek_Position2.EnumPositionUnterart.POSITION_NORMAL


        Select Case pMwmOnrmXmlPos.wPosArt
            Case 0
                'Gerippos
                enumPositionUnterart = Classes.DataClasses.Projek_Position2.EnumPositionUnterart.POSITION_NORMAL
            Case 1
                'Vollpos
                enumPositionUnterart = Classes.DataClasses.Projek_Position2.EnumPositionUnterart.POSITION_NORMAL
            Case 2
                'Variantenpos
                enumPositionUnterart = Classes.DataClasses.Projek_Position2.EnumPositionUnterart.POSITION_NORMAL
            Case 3
                'Wahlposition
                enumPositionUnterart = Classes.DataClasses.Projek_Position2.EnumPositionUnterart.POSITION_ALTERNATIV
            Case 4
                'Eventualposition
                enumPositionUnterart = Classes.DataClasses.Projek_Position2.EnumPositionUnterart.POSITION_EVENTUAL
        End Select

        Return enumPositionUnterart
    End Function

    ''' <summary>
    ''' Flattens the rows of every entry into one list and keeps file order, which ImportToDB relies
    ''' on when it assigns LfdNr.
    ''' </summary>
    Private Shared Function XMLPositionenToDBPositionen(ByVal pXMLPositionen As OeNormXMLPositionen) As List(Of Classes.DataClasses.Projek_Position2)
        Dim rvLstPositionen As New List(Of Classes.DataClasses.Projek_Position2)
        Dim lstPositionen As New List(Of Classes.DataClasses.Projek_Position2)

        For Each pXMLPos As OeNormXMLPos In pXMLPositionen
            lstPositionen.AddRange(XMLPosToDBPositionen(pXMLPos))
        Next
        rvLstPositionen = lstPositionen

        Return rvLstPositionen
    End Function

    Private Shared Function XMLPosToDBPositionen(ByVal pXMLPos As OeNormXMLPos) As List(Of Classes.DataClasses.Projek_Position2)
        Dim lstPositionen As New List(Of Classes.DataClasses.Projek_Position2)

        Dim enumPosArt As Classes.DataClasses.Projek_Position2.EnumPositionArt = GetDBPosArt(pXMLPos.Pos)

        ' A skipped Grundtext still reaches the database, because its text is put in front of the
        ' following Folgepos entries through GetGrundTextPos.
        If enumPosArt = Classes.DataClasses.Projek_Position2.EnumPositionArt.POSITION_LEER Then Return lstPositionen

        'Folgepos hinzufügen:
        Dim objLastPos As New Classes.DataClasses.Projek_Position2
        Dim rvLstPos As New List(Of Classes.DataClasses.Projek_Position2)
        rvLstPos.Add(objLastPos)

        With objLastPos
            .PosArtEnum = enumPosArt
            .UnterArt = CInt(GetDBPosUnterart(pXMLPos.Pos))

            .Mengeneinheit = pXMLPos.Pos.szEinheit
            .Bezeichnung = pXMLPos.Pos.szKurzText
            .Text = pXMLPos.Pos.szKurzText
            ' bNotEmpty is an Integer, and any non-zero value counts as filled.
            If pXMLPos.Pos.dblLvMenge.bNotEmpty Then .SollMenge = pXMLPos.Pos.dblLvMenge.dftVal
            If pXMLPos.Pos.btgEP.dblGesamt.bNotEmpty <> 0 Then .EHPreis = pXMLPos.Pos.btgEP.dblGesamt.dftVal
            ' Festpreis is the total price divided by the quantity, so GP 500 with quantity 4
            ' gives 125. With a quantity of 0 the total is taken unchanged, so GP 500 gives 500.
            If pXMLPos.Pos.dblGP.bNotEmpty Then .Festpreis = If(objLastPos.SollMenge = 0.0, pXMLPos.Pos.dblGP.dftVal, pXMLPos.Pos.dblGP.dftVal / objLastPos.SollMenge)

            ' PosNr and Nr are set only for the entries that PosNrAnzeigen accepts; Nr is szOz
            ' prefixed with "ÖNORM-".
            If pXMLPos.PosNrAnzeigen Then
                .PosNr = pXMLPos.Pos.szOzFormatted
                .Nr = "ÖNORM-" & pXMLPos.Pos.szOz
            End If
        End With

        ' Replaces the text markers with spaces: "[TA01:[Beton]]" becomes " Beton]]" after this
        ' line and " Beton " after the "]]" replacement.
        pXMLPos.Text = System.Text.RegularExpressions.Regex.Replace(pXMLPos.Text, "\[TA\d\d:\[", " ")
        pXMLPos.Text = System.Text.RegularExpressions.Regex.Replace(pXMLPos.Text, "\[TB\d\d:\[", " ")
        pXMLPos.Text = System.Text.RegularExpressions.Regex.Replace(pXMLPos.Text, "\]\]", " ")

        'evtl. Grundtext hinzufügen:
        Dim objGrundTextPos = pXMLPos.GetGrundTextPos
        ' The cleaned text, with any Grundtext put in front, is written back into pXMLPos itself,
        ' so the entry keeps this text after the call.
        If IsNothing(objGrundTextPos) = False Then
            If String.IsNullOrEmpty(objGrundTextPos.Text) = False Then
                pXMLPos.Text = objGrundTextPos.Text & vbNewLine & pXMLPos.Text
            End If
        End If

        'Pos hinzufügen:
        If String.IsNullOrEmpty(pXMLPos.Text) = False Then
            If objLastPos.PosArt = "G" Or objLastPos.PosArt = "O" Or objLastPos.PosArt = "T" Then
                'neue Position anlegen 
                objLastPos = New Classes.DataClasses.Projek_Position2
                rvLstPos.Add(objLastPos)

                objLastPos.PosArt = "I"
                objLastPos.UnterArt = 0
            End If

            ' A row of kind L takes the text alone. Any other row gets the short text and the long
            ' text together in both Bezeichnung and Text, for example short text "Mauerwerk" and
            ' text "Ziegel 25 cm" become "Mauerwerk" and "Ziegel 25 cm" on two lines.
            If objLastPos.PosArt = "L" Then
                objLastPos.Text = pXMLPos.Text
            Else
                Dim strBez As String = ""
                If String.IsNullOrEmpty(pXMLPos.Pos.szKurzText) = False Then strBez &= pXMLPos.Pos.szKurzText & vbNewLine

                strBez &= pXMLPos.Text

                objLastPos.Bezeichnung = strBez
                objLastPos.Text = strBez
            End If
        End If

        lstPositionen = rvLstPos

        Return lstPositionen
    End Function

    ''' <summary>
    ''' Turns an entry type into a label; any value not listed gives "NICHT_DEF".
    ''' </summary>
    Private Shared Function XMLPosTypToString(ByVal pintXMLPosTyp As Integer) As String
        Dim rvStrOenormTyp As String

        Select Case pintXMLPosTyp
            Case MWMONRMXML_TYP_LV
                rvStrOenormTyp = "LV"
            Case MWMONRMXML_TYP_HG
                rvStrOenormTyp = "HG"
            Case MWMONRMXML_TYP_OG
                rvStrOenormTyp = "OG"
            Case MWMONRMXML_TYP_LG
                rvStrOenormTyp = "LG"
            Case MWMONRMXML_TYP_ULG
                rvStrOenormTyp = "ULG"
            Case MWMONRMXML_TYP_UNGETEILTEPOS
                rvStrOenormTyp = "UNGETEILTEPOS"
            Case MWMONRMXML_TYP_GRUNDTEXT
                rvStrOenormTyp = "GRUNDTEXT"
            Case MWMONRMXML_TYP_FOLGEPOS
                rvStrOenormTyp = "FOLGEPOS"
            Case MWMONRMXML_TYP_POS
                rvStrOenormTyp = "POS"
            Case Else
                rvStrOenormTyp = "NICHT_DEF"
        End Select

        Return rvStrOenormTyp
    End Function

    ''' <summary>
    ''' Turns a wPosArt value into a label; any value not listed gives "NICHT_DEF".
    ''' </summary>
    Private Shared Function XMLPosArtToString(ByVal pintXMLPosArt As Integer) As String
        Dim rvStrOenormTyp As String

        Select Case pintXMLPosArt
            Case MWMONRMXML_POSART_NOTDEFINED
                rvStrOenormTyp = "NOTDEFINED"
            Case MWMONRMXML_POSART_NORMAL
                rvStrOenormTyp = "NORMAL"
            Case MWMONRMXML_POSART_NORMAL_VARIANTE
                rvStrOenormTyp = "NORMAL_VARIANTE"
            Case MWMONRMXML_POSART_WAHL
                rvStrOenormTyp = "WAHL"
            Case MWMONRMXML_POSART_EVENTUAL
                rvStrOenormTyp = "EVENTUAL"
            Case Else
                rvStrOenormTyp = "NICHT_DEF"
        End Select

        Return rvStrOenormTyp
    End Function

#End Region
End Class

''' <summary>
''' Holds the header and the entries of one file and owns the native handle for as long as
''' DateiEinlesen runs.
''' </summary>
Class OeNormXMLDatei
    Private _Kopfdaten As OeNormXMLKopf

    Private _Positionen As OeNormXMLPositionen

    Public Property Kopfdaten() As OeNormXMLKopf
        Get
            Return Me._Kopfdaten
        End Get
        Set(ByVal value As OeNormXMLKopf)
            Me._Kopfdaten = value
        End Set
    End Property

    Public Property Positionen() As OeNormXMLPositionen
        Get
            Return Me._Positionen
        End Get
        Set(ByVal value As OeNormXMLPositionen)
            Me._Positionen = value
        End Set
    End Property

    Public Sub New()
        Clear()
    End Sub

    ''' <summary>
    ''' Reuses the existing header and entry objects and only empties them, so references the caller
    ''' already holds stay valid.
    ''' </summary>
    Public Sub Clear()
        If IsNothing(_Kopfdaten) Then _Kopfdaten = New OeNormXMLKopf()
        _Kopfdaten.Clear()

        If IsNothing(_Positionen) Then _Positionen = New OeNormXMLPositionen()
        _Positionen.Clear()
    End Sub

    ''' <summary>
    ''' Returns True only after the init, test, open, header and entry steps have all succeeded.
    ''' Otherwise prefstrErrMsg says which step failed and adds the library's text where one is
    ''' available. Exceptions are not caught here and go to the caller once Finally has run.
    ''' </summary>
    Public Function DateiEinlesen(ByVal pstrLVDateiPfad As String, ByRef prefstrErrMsg As String) As Boolean
        Dim blnErg As Boolean = False

        prefstrErrMsg = ""

        Dim lngHandle As Integer = 0

        Try
            ' Clearing first means a failed read leaves the object empty rather than holding data
            ' from an earlier file.
            Me.Clear()

            Dim errXml As MwmOnrmXml.MwmOnrmXmlError = New MwmOnrmXml.MwmOnrmXmlError

            ' Initialisieren, für Vollversion Windows erforderlich
            If MwmOnrmXml.MwmOnrmXmlImpInit(lngHandle, "YOUR-LICENSE-KEY", errXml) = False Then
                ' Resetting the handle makes Finally skip close and deinit after a failed init.
                lngHandle = 0
                prefstrErrMsg = "Fehler beim Initialisieren:" & vbNewLine & errXml.szText
                Exit Try
            End If

            ' Öffnen der Datei, sofern es sich um eine ONORM-Datei handelt
            If MwmOnrmXml.MwmOnrmXmlImpTestFile(lngHandle, pstrLVDateiPfad) = False Then
                prefstrErrMsg = "Falsches Dateiformat / Keine gültige ÖNORM A 2063-Datei"
                ' The library's error text is added only when MwmOnrmXmlImpGetError reports one.
                If MwmOnrmXml.MwmOnrmXmlImpGetError(lngHandle, errXml) Then prefstrErrMsg = prefstrErrMsg & vbNewLine & errXml.szText
                Exit Try
            End If

            ' Datei hier öffnen
            If Not MwmOnrmXml.MwmOnrmXmlImpOpen(lngHandle, pstrLVDateiPfad) = True Then
                prefstrErrMsg = "Fehler beim Öffnen der Datei"
                If MwmOnrmXml.MwmOnrmXmlImpGetError(lngHandle, errXml) = True Then prefstrErrMsg = prefstrErrMsg & ":" & vbNewLine & errXml.szText
                Exit Try
            End If

            ' Header einlesen:
            If Kopfdaten.Einlesen(lngHandle, prefstrErrMsg) = False Then
                prefstrErrMsg = "Fehler beim Einlesen des Dateikopfs:" & vbNewLine & prefstrErrMsg
                Exit Try
            End If

            ' Positionen einlesen:
            If Positionen.Einlesen(lngHandle, prefstrErrMsg) = False Then
                prefstrErrMsg = "Fehler beim Einlesen der Positionen:" & vbNewLine & prefstrErrMsg
                Exit Try
            End If


            blnErg = True

        Finally
            ' Runs after success, after any Exit Try and after an exception, so an open handle is
            ' always closed and then deinitialised.
            If lngHandle <> 0 Then
                MwmOnrmXml.MwmOnrmXmlImpClose(lngHandle)
                MwmOnrmXml.MwmOnrmXmlImpDeinit(lngHandle)
            End If
        End Try

        Return blnErg
    End Function
End Class

''' <summary>
''' Holds the native header record of one file.
''' </summary>
Class OeNormXMLKopf
    Private _Kopf As MwmOnrmXml.MwmOnrmXmlHeader

    Private _Text As String

    Public Property Kopf() As MwmOnrmXml.MwmOnrmXmlHeader
        Get
            Return Me._Kopf
        End Get
        Set(ByVal value As MwmOnrmXml.MwmOnrmXmlHeader)
            Me._Kopf = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return Me._Text
        End Get
        Set(ByVal value As String)
            Me._Text = value
        End Set
    End Property


    Public Sub New()
        Clear()
    End Sub

    Public Sub Clear()
        Me._Kopf = New MwmOnrmXml.MwmOnrmXmlHeader()

        Me._Text = ""
    End Sub

    ''' <summary>
    ''' Reads the header for an open handle. It fails only when MwmOnrmXmlImpHeader returns False
    ''' and MwmOnrmXmlImpGetError also returns an error; a False result without an error still
    ''' counts as read.
    ''' </summary>
    Public Function Einlesen(ByVal hOnrm As Integer, ByRef prefstrErrMsg As String) As Boolean
        Dim blnErg As Boolean = False

        prefstrErrMsg = ""
        Me.Clear()

        Dim errXml As New MwmOnrmXml.MwmOnrmXmlError()

        ' Me.Kopf is a property passed ByRef, so Visual Basic passes a temporary copy and writes
        ' the filled value back through the setter.
        If MwmOnrmXml.MwmOnrmXmlImpHeader(hOnrm, Me.Kopf) = False AndAlso MwmOnrmXml.MwmOnrmXmlImpGetError(hOnrm, errXml) Then
            ' Fehler beim Einlesen des Kopfes
            prefstrErrMsg = errXml.szText
        Else
            blnErg = True
        End If

        Return blnErg
    End Function
End Class

''' <summary>
''' One entry of the file, with its native record, its assembled long text and links to its
''' neighbours in file order.
''' </summary>
Class OeNormXMLPos
    Private _Next As OeNormXMLPos

    Private _Pos As MwmOnrmXml.MwmOnrmXmlPosition
    ''' <summary>
    ''' True for LV, group levels and Grundtext, and for the three position types only when wPosArt
    ''' is non-zero.
    ''' </summary>
    Public ReadOnly Property PosNrAnzeigen As Boolean
        Get
            Dim objPos As MwmOnrmXml.MwmOnrmXmlPosition = Me.Pos

            Return objPos.wType = MWMONRMXML_TYP_LV Or
                objPos.wType = MWMONRMXML_TYP_HG Or
                objPos.wType = MWMONRMXML_TYP_OG Or
                objPos.wType = MWMONRMXML_TYP_LG Or
                objPos.wType = MWMONRMXML_TYP_ULG Or
                objPos.wType = MWMONRMXML_TYP_GRUNDTEXT Or
                (objPos.wType = MWMONRMXML_TYP_UNGETEILTEPOS And ((objPos.wPosArt <> 0) = True)) Or
                (objPos.wType = MWMONRMXML_TYP_FOLGEPOS And ((objPos.wPosArt <> 0) = True)) Or
                (objPos.wType = MWMONRMXML_TYP_POS And ((objPos.wPosArt <> 0) = True))
        End Get
    End Property

    Private _Prev As OeNormXMLPos

    Private _Text As String

    Public Property [Next]() As OeNormXMLPos
        Get
            Return Me._Next
        End Get
        Set(ByVal value As OeNormXMLPos)
            Me._Next = value
        End Set
    End Property

    Public Property Pos() As MwmOnrmXml.MwmOnrmXmlPosition
        Get
            Return Me._Pos
        End Get
        Set(ByVal value As MwmOnrmXml.MwmOnrmXmlPosition)
            Me._Pos = value
        End Set
    End Property

    Public Property Prev() As OeNormXMLPos
        Get
            Return Me._Prev
        End Get
        Set(ByVal value As OeNormXMLPos)
            Me._Prev = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return Me._Text
        End Get
        Set(ByVal value As String)
            Me._Text = value
        End Set
    End Property

    Public Sub New()
        Clear()
    End Sub

    Public Sub Clear()
        Me._Pos = New MwmOnrmXml.MwmOnrmXmlPosition()

        Me._Text = ""

        Me._Prev = Nothing
        Me._Next = Nothing
    End Sub

    ''' <summary>
    ''' Reads the next entry from the handle and then its long text in chunks. Succeeds only if the
    ''' entry was read and the library reported no error text.
    ''' </summary>
    Public Function Einlesen(ByVal hOnrm As Integer, ByRef prefstrErrMsg As String) As Boolean
        Dim blnErg As Boolean
        Dim blnOK As Boolean = False

        prefstrErrMsg = ""
        Me.Clear()

        ' Me.Pos is passed ByRef through the property, so the filled record is written back
        ' through the setter.
        blnErg = MwmOnrmXml.MwmOnrmXmlImpPos(hOnrm, Me.Pos)

        Dim errXml As MwmOnrmXml.MwmOnrmXmlError

        Dim strPosText As String = ""
        If blnErg = True Then
            Dim OenormText = New MwmOnrmXml.OENORMTEXT

            ' Called with length 0 and offset 0, and the return value is used as the total text
            ' size for the loop below.
            Dim lngSize = MwmOnrmXml.MwmOnrmXmlImpGetText(hOnrm, 2, OenormText, 0, 0)

            Dim lngTotRead = 0, lngIndex = 0, lngChunk As Integer
            ' Adds up the returned chunk counts until the total size is reached, appending each
            ' chunk's sText. The first call passes index 0 and later calls pass 1.
            While lngTotRead < lngSize
                lngChunk = MwmOnrmXml.MwmOnrmXmlImpGetText(hOnrm, 2, OenormText, 1001, lngIndex)
                lngTotRead += lngChunk
                strPosText &= OenormText.sText
                lngIndex = 1
            End While
        End If

        Me.Text = strPosText

        errXml = New MwmOnrmXml.MwmOnrmXmlError
        ' Collects every error the library has queued, one per line, until MwmOnrmXmlImpGetError
        ' returns False.
        Do While MwmOnrmXml.MwmOnrmXmlImpGetError(hOnrm, errXml)
            prefstrErrMsg &= errXml.szText & vbNewLine
        Loop

        blnOK = (blnErg = True And String.IsNullOrEmpty(prefstrErrMsg) = True)

        Return blnOK
    End Function

    ''' <summary>
    ''' Walks back over Folgepos entries and returns the first earlier entry only if it is a
    ''' Grundtext. For Grundtext, Folgepos A, Folgepos B, calling this on B goes to A and then to
    ''' the Grundtext and returns it. A non-Folgepos entry returns itself if it is a Grundtext and
    ''' Nothing otherwise.
    ''' </summary>
    Public Function GetGrundTextPos() As OeNormXMLPos
        Dim rvGrundTextPos As OeNormXMLPos = Nothing
        Dim objCurrentPos As OeNormXMLPos = Me

        Do While IsNothing(objCurrentPos) = False AndAlso objCurrentPos.Pos.wType = MWMONRMXML_TYP_FOLGEPOS
            objCurrentPos = objCurrentPos.Prev
        Loop

        If IsNothing(objCurrentPos) Then Return Nothing

        If objCurrentPos.Pos.wType = MWMONRMXML_TYP_GRUNDTEXT Then
            ' Grundtext
            rvGrundTextPos = objCurrentPos
        End If

        Return rvGrundTextPos
    End Function

End Class

''' <summary>
''' Ordered collection of the file's entries, which can be enumerated and indexed.
''' </summary>
Class OeNormXMLPositionen
    Implements IEnumerable(Of OeNormXMLPos)

    Private _Positionen As List(Of OeNormXMLPos)

    Public Sub New()
        Clear()
    End Sub

    Public Sub Clear()
        If IsNothing(_Positionen) Then _Positionen = New List(Of OeNormXMLPos)()
        _Positionen.Clear()
    End Sub

    ''' <summary>
    ''' Reads entries until one read fails, which is how the end of the entries is reached. Error
    ''' text from each read, including the final one, is gathered in prefstrErrMsg.
    ''' </summary>
    Public Function Einlesen(ByVal hOnrm As Integer, ByRef prefstrErrMsg As String) As Boolean
        Dim blnErg As Boolean
        Dim blnOK As Boolean = False

        prefstrErrMsg = ""
        Me.Clear()

        blnErg = False

        Dim objOeNormXMLLastPos As OeNormXMLPos = Nothing

        Do
            Dim objOeNormXMLPos As New OeNormXMLPos()
            Dim strErrMsg As String = ""

            blnErg = objOeNormXMLPos.Einlesen(hOnrm, strErrMsg)

            If blnErg = True Then
                ' Links each new entry to the one before it in both directions; the first entry
                ' keeps Prev as Nothing.
                If IsNothing(objOeNormXMLLastPos) = False Then objOeNormXMLLastPos.Next = objOeNormXMLPos
                objOeNormXMLPos.Prev = objOeNormXMLLastPos
                _Positionen.Add(objOeNormXMLPos)
            End If
            objOeNormXMLLastPos = objOeNormXMLPos

            If String.IsNullOrEmpty(strErrMsg) = False Then
                prefstrErrMsg &= strErrMsg & vbNewLine
            End If
        Loop While blnErg = True

        ' The last read of the loop always fails, so success is decided only by whether any error
        ' text was gathered.
        blnOK = String.IsNullOrEmpty(prefstrErrMsg)

        Return blnOK
    End Function


#Region "GetEnumrator()"
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumeratorGeneric()
    End Function

    Public Function GetEnumeratorGeneric() As System.Collections.Generic.IEnumerator(Of OeNormXMLPos) Implements System.Collections.Generic.IEnumerable(Of OeNormXMLPos).GetEnumerator
        ' Returns the inner list's enumerator, so changing the list while enumerating throws as
        ' List(Of T) does.
        Return CType(_Positionen.GetEnumerator, IEnumerator(Of OeNormXMLPos))
    End Function

    ''' <summary>
    ''' Passes the index to the inner list, so an index outside 0 to Count - 1 throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default ReadOnly Property Item(ByVal index As Integer) As OeNormXMLPos
        Get
            Return _Positionen(index)
        End Get
    End Property
#End Region

End Class
