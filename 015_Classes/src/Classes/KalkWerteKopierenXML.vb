' Builds an XML text with a DrohnenAufmass root holding one Projekt element per copy entry. Each
' element carries the actual or the target quantity, as AppSettings.Menge decides, plus the
' project number of the first target position and the LfdNr of every target position. Any
' exception is shown in an error box, and an empty string is returned.
Imports System.Xml.Linq
Imports System.Windows
Imports Common.VB.Dialogs
Imports Common.VB.Classes

Namespace Classes
Public Class KalkWerteKopierenXML
  Public Shared Function CreateXMLText(plisVonNachListenKlasse As List(Of VonNachListenKlasse)) As String
    Dim strReturn As String = ""
    Try

      Dim IstMengeString As String
      Dim SollMengeString As String
      Dim Doc As New XDocument()
      Dim RootNode As XElement = New XElement("DrohnenAufmass")

      Doc.Add(New XComment($"Datenaufbereitung aus DrohnenAufmass ({DateTime.Now.ToString("dd.MM.yyyy, HH:mm")})"))
      Doc.Add(RootNode)

      For Each kopierZeile In plisVonNachListenKlasse
        Dim PosNode As XElement = New XElement("Projekt")
        ' Only the quantity matching the setting is written; any value other than "IST" or "SOLL"
        ' yields a Projekt element with no quantity.
        Select Case AppSettings.Instance.Menge
          Case "IST"
            IstMengeString = XMLHelper.ToXMLString(kopierZeile.IstMenge, "dd.MM.yyyy HH:mm:ss")
            PosNode.Add(New XElement("IstMenge", IstMengeString))
          Case "SOLL"
            SollMengeString = XMLHelper.ToXMLString(kopierZeile.SollMenge, "dd.MM.yyyy HH:mm:ss")
            PosNode.Add(New XElement("SollMenge", SollMengeString))
        End Select
        ' The project number comes from the first entry of PrjPosNachListe alone, so all target
        ' positions of one entry are written under that one project.
        SollMengeString = XMLHelper.ToXMLString(kopierZeile.PrjPosNachListe.FirstOrDefault.Model.PrjNr, "dd.MM.yyyy HH:mm:ss")
        PosNode.Add(New XElement("PrjNr", SollMengeString))

        Dim LfdNrListNode As XElement = New XElement("LfdNrList")
        For Each VMStuff In kopierZeile.PrjPosNachListe
          SollMengeString = XMLHelper.ToXMLString(CStr(VMStuff.Model.LfdNr), "dd.MM.yyyy HH:mm:ss")
          LfdNrListNode.Add(New XElement("LfdNr", SollMengeString))
        Next
        PosNode.Add(LfdNrListNode)
        RootNode.Add(PosNode)
      Next
      strReturn = Doc.ToString
    Catch ex As Exception
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
    End Try
    Return strReturn
  End Function
End Class
End Namespace
