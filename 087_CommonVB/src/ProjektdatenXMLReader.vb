' Loads a project-data XML file and maps each AttachmentDocument element, searched across the
' whole document, to an AttachementDocument; without an Attachments child under Projektdaten the
' list stays empty.
Imports System.Xml.Linq

Public Class ProjektdatenXMLReader


    Public Shared Function ReadAttachments(pstrProjektdatenXML As String) As List(Of AttachementDocument)

        Dim rtnList = New List(Of AttachementDocument)

        Dim parent = XDocument.Load(pstrProjektdatenXML)

        If Not IsNothing(parent.Element("Projektdaten").Element("Attachments")) Then

            Dim attachFiles = parent.Descendants("AttachmentDocument")

            For Each p In attachFiles

                Dim doc = New AttachementDocument
                ' IssuerAssignedID is read with .Value and must exist; the string casts yield
                ' Nothing for missing elements.
                doc.Id = p.Element("IssuerAssignedID").Value
                doc.Filename = CType(p.Element("FileName"), String)

                ' Compares case-sensitively, so only exact ZUGFERD falls back to FileName for an
                ' empty Name.
                If ((AppSettings.Modus = "ZUGFERD") And String.IsNullOrEmpty(CType(p.Element("Name"), String))) Then
                    doc.Name = CType(p.Element("FileName"), String)
                Else
                    doc.Name = CType(p.Element("Name"), String)
                End If

                doc.Uri = CType(p.Element("Uri"), String)
                doc.TypeCode = CType(p.Element("TypeCode"), String)
                doc.ReferenceTypeCode = CType(p.Element("ReferenceTypeCode"), String)
                rtnList.Add(doc)

            Next
        End If

        Return rtnList

    End Function

End Class
