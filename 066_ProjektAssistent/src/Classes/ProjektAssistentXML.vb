' Turns a list of position dictionaries into XML text. A comment with the creation time comes
' first, then a ProjektAssistentPositionen root holding one Pos element per dictionary, with
' PosArt, Nr, Bez, SollMenge and IstMenge children. Any error is shown through CdMsgBox, and the
' function then returns an empty string.
Imports MeldaRo.Entities
Imports Common.Classes
Imports Common.Dialogs
Imports Common.Converters

Namespace Classes
Public Class ProjektAssistentXML

    Public Shared Function CreateXMLText(plisPrjPosDicts As List(Of Dictionary(Of String, Object))) As String

        Dim strXML As String = ""

        Dim strText As String

        Try
            Dim doc As New XDocument

            Dim elemPosListe As New XElement("ProjektAssistentPositionen")
            doc.Add(New XComment("Datenaufbereitung ProjektPositionen aus ProjektAssistent (" & DateTime.Now.ToString("dd.MM.yyyy, HH:mm") & ")"))
            doc.Add(elemPosListe)

            ' Every dictionary needs all five keys with convertible values; a missing key or a
            ' failed CStr/CDbl throws, and the result is then "" rather than partial XML. An empty
            ' list gives just the comment and an empty root.
            For Each dicPos In plisPrjPosDicts

                Dim elemPos As New XElement("Pos")

                strText = XMLHelper.ToXMLString(CStr(dicPos("PosArt")), "dd.MM.yyyy HH:mm:ss")
                elemPos.Add(New XElement("PosArt", strText))
                strText = XMLHelper.ToXMLString(CStr(dicPos("Nr")), "dd.MM.yyyy HH:mm:ss")
                elemPos.Add(New XElement("Nr", strText))
                strText = XMLHelper.ToXMLString(CStr(dicPos("Bez")), "dd.MM.yyyy HH:mm:ss")
                elemPos.Add(New XElement("Bez", strText))
                strText = XMLHelper.ToXMLString(CDbl(dicPos("SollMenge")), "dd.MM.yyyy HH:mm:ss")
                elemPos.Add(New XElement("SollMenge", strText))
                strText = XMLHelper.ToXMLString(CDbl(dicPos("IstMenge")), "dd.MM.yyyy HH:mm:ss")
                elemPos.Add(New XElement("IstMenge", strText))

                elemPosListe.Add(elemPos)

            Next

            ' XDocument.ToString leaves out the XML declaration.
            strXML = doc.ToString

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

        Return strXML

    End Function

End Class
End Namespace
