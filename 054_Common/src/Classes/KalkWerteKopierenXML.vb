' Builds an XML text that records the copy steps collected in a list of VonNachListenKlasse
' entries. A comment stamped with the current local time comes first, followed by the root
' KalkWerteKopieren, which holds one Projekt element per entry. Each Projekt holds the three copy
' flags, the source project number with one LfdNrVon per source position, and the target project
' number with the target LfdNr values grouped under LfdNrNach. MainWindowViewModel.CommandClose
' calls this and writes the result to a file only if the result is not empty.
Imports System.Xml.Linq

Namespace Classes
Public Class KalkWerteKopierenXML

    Public Shared Function CreateXMLText(plisVonNachListenKlasse As List(Of VonNachListenKlasse)) As String
        ' This stays empty unless the whole document is built, so any exception makes the method
        ' show the error and return an empty string.
        Dim strXML As String = ""

        Try
            Dim xDocKalkWerteKopieren As XDocument = New XDocument

            'XMLRootKnoten erstellen
            Dim xKonfig As XElement = New XElement("KalkWerteKopieren")
            xDocKalkWerteKopieren.Add(New XComment($"Datenaufbereitung aus KalkWerteKopierenn ({Date.Now.ToString("dd.MM.yyyy, HH:mm")})"))
            xDocKalkWerteKopieren.Add(xKonfig)

            Dim strSpeichernText As String
            For Each Liste As VonNachListenKlasse In plisVonNachListenKlasse
                'zuerst den Ursprung 
                Dim xProjekt As XElement = New XElement("Projekt")

                strSpeichernText = Common.VB.Classes.XMLHelper.ToXMLString(Liste.KopiereMaterial, "dd.MM.yyyy HH:mm:ss")
                xProjekt.Add(New XElement("Material", strSpeichernText))

                strSpeichernText = Common.VB.Classes.XMLHelper.ToXMLString(Liste.KopiereLohn, "dd.MM.yyyy HH:mm:ss")
                xProjekt.Add(New XElement("Lohn", strSpeichernText))

                strSpeichernText = Common.VB.Classes.XMLHelper.ToXMLString(Liste.KopiereFremd, "dd.MM.yyyy HH:mm:ss")
                xProjekt.Add(New XElement("Fremd", strSpeichernText))

                ' Only the first source position supplies the project number. An empty
                ' PrjPosVonListe makes FirstOrDefault return Nothing, and the Model access then
                ' throws into the Catch.
                strSpeichernText = Common.VB.Classes.XMLHelper.ToXMLString(Liste.PrjPosVonListe.FirstOrDefault.Model.PrjNr, "dd.MM.yyyy HH:mm:ss")
                xProjekt.Add(New XElement("PrjNrVon", strSpeichernText))

                ' Source numbers are added as sibling elements directly under Projekt. For
                ' example, source positions with LfdNr 3 and 5 give two LfdNrVon elements next to
                ' PrjNrVon.
                For Each Pos As ViewModels.ProjektPositionViewModel In Liste.PrjPosVonListe
                    strSpeichernText = Common.VB.Classes.XMLHelper.ToXMLString(CStr(Pos.Model.LfdNr), "dd.MM.yyyy HH:mm:ss")
                    xProjekt.Add(New XElement("LfdNrVon", strSpeichernText))
                Next

                strSpeichernText = Common.VB.Classes.XMLHelper.ToXMLString(Liste.PrjPosNachListe.FirstOrDefault.Model.PrjNr, "dd.MM.yyyy HH:mm:ss")
                xProjekt.Add(New XElement("PrjNrNach", strSpeichernText))

                ' Unlike the source side, the target numbers are nested in one wrapper element
                ' with a LfdNr child per position.
                Dim xLfdNr As XElement = New XElement("LfdNrNach")

                For Each Pos As ViewModels.ProjektPositionViewModel In Liste.PrjPosNachListe
                    strSpeichernText = Common.VB.Classes.XMLHelper.ToXMLString(CStr(Pos.Model.LfdNr), "dd.MM.yyyy HH:mm:ss")
                    xLfdNr.Add(New XElement("LfdNr", strSpeichernText))
                Next
                xProjekt.Add(xLfdNr)

                xKonfig.Add(xProjekt)
            Next

            strXML = xDocKalkWerteKopieren.ToString

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
        End Try
        Return strXML
    End Function

End Class
End Namespace
