' Runs as a console entry point that reads key=value arguments into AppSettings, checks the
' requested action and, for AnhaengeEinfuegen, adds attachment references from a project-data XML
' file to an existing invoice XML via the ZUGFeRD library. Main calls GetAppSettings first and
' hands the ShowMsgBoxes flag to DialogService before any dialog appears. Each step is recorded in
' a local string so the catch blocks can name it. The process returns 0 on success and -1 after
' any failed check or exception.
Imports Common.VB.Interfaces
Imports System.Xml
Imports s2industries.ZUGFeRD

Module Program

    Public Property InvoiceProvider As Object
    ''' <summary>
    ''' Splits each argument at its first '=', so InvoiceDir=C:\a=b gives key InvoiceDir and value
    ''' C:\a=b; an argument without '=' becomes a key with an empty value. Keys match ignoring case.
    ''' Returns True in every path, so problems surface as exceptions that Main reports.
    ''' </summary>
    Private Function GetAppSettings(parrCmdLineArgs As String()) As Boolean

        Dim strValue As String = ""
        Dim dict As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        Dim strParamKey As String
        Dim strParamValue As String

        For i = 0 To parrCmdLineArgs.Length - 1
            Dim strItem = parrCmdLineArgs(i)
            Dim index = strItem.IndexOf("=")
            strParamKey = If(index < 0, strItem, strItem.Substring(0, index))
            strParamValue = If(index < 0, "", strItem.Substring(index + 1))
            ' A repeated key, even differing only in case, makes Dictionary.Add throw
            ' ArgumentException, which Main reports as an error while reading the parameters.
            dict.Add(strParamKey, strParamValue)
        Next

        ' Each setting is reset before lookup, so an absent argument always yields the default
        ' rather than an earlier value.
        AppSettings.Modus = ""
        If dict.TryGetValue("Modus", strValue) Then AppSettings.Modus = strValue

        AppSettings.Action = ""
        If dict.TryGetValue("Action", strValue) Then AppSettings.Action = strValue

        AppSettings.InvoiceDirectory = ""
        If dict.TryGetValue("InvoiceDir", strValue) Then AppSettings.InvoiceDirectory = strValue

        AppSettings.InvoiceXML = ""
        If dict.TryGetValue("InvoiceXML", strValue) Then AppSettings.InvoiceXML = strValue

        AppSettings.ProjektDatenXML = ""
        If dict.TryGetValue("ProjektDatenXML", strValue) Then AppSettings.ProjektDatenXML = strValue

        AppSettings.ShowMsgBoxes = True
        ' Only the exact value 0 turns dialogs off; anything else, such as false or the empty
        ' value of a bare ShowMsgBoxes argument, keeps them on.
        If dict.TryGetValue("ShowMsgBoxes", strValue) Then AppSettings.ShowMsgBoxes = Not String.Equals(strValue, "0")

        Return True
    End Function

    <STAThread>
    Public Function Main(parrCmdLineArgs As String()) As Integer

        Dim strAction As String = ""

        Try

            strAction = "Einlesen der Kommandozeilenparamenter"
            If Not GetAppSettings(parrCmdLineArgs) Then
                Return -1
            End If

            ' Set before any ShowMsg or ShowErr call so the checks below already follow the flag.
            DialogService.Instance.ShowMsgBoxes = AppSettings.ShowMsgBoxes

            '##########################################################################################################################################
            ' Werden alle Parameter benötigt?
            '##########################################################################################################################################
            strAction = "Prüfen der allgemeinen Parameter"
            If String.IsNullOrEmpty(AppSettings.Action) Then
                DialogService.Instance.ShowMsg("Parameter-Prüfung: Parameter 'Action' fehlt.", "CodexZUGFeRDTool", MsgButton.OK, MsgImage.Error, MsgResult.None)
                Return -1
            End If

            ' The action must appear in Actions.AllActions, compared ignoring case; a listed
            ' action other than AnhaengeEinfuegen still reaches the NotImplementedException below,
            ' which the catch turns into -1.
            If Not Actions.AllActions.Contains(AppSettings.Action, StringComparer.OrdinalIgnoreCase) Then
                DialogService.Instance.ShowMsg("Parameter-Prüfung: Ungültiger Wert für Parameter 'Action': " & AppSettings.Action, "CodexZUGFeRDTool", MsgButton.OK, MsgImage.Error, MsgResult.None)
                Return -1
            End If

            '##########################################################################################################################################
            ' Parmeter OK, los geht's
            '##########################################################################################################################################
            strAction = "Ausführen der Aktion"

            ' Both sides are upper-cased, so any casing matches; the method's return code becomes
            ' the exit code.
            If AppSettings.Action.ToUpper = "AnhaengeEinfuegen".ToUpper Then
                Return AnhaengeEinfügen()
            Else
                Throw New NotImplementedException($"Funktion ""{AppSettings.Action}"" wurde nicht implementiert.")
            End If

        Catch ex As Exception
            ' strAction holds the step reached when the exception was thrown, e.g. Fehler beim
            ' Ausführen der Aktion.
            DialogService.Instance.ShowErr(ex, "Fehler beim " & strAction, MsgButton.OK)
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Checks the directory and both input files, reads the attachment list and, only if it is
    ''' non-empty, copies the invoice, loads it, adds one referenced document per recognized
    ''' attachment and saves it as invoice.xml. Returns 0 with no file touched when there are no
    ''' attachments.
    ''' </summary>
    Private Function AnhaengeEinfügen() As Integer
        Dim strAction = ""
        Try
            strAction = "Prüfen der Parameter"
            If String.IsNullOrEmpty(AppSettings.InvoiceDirectory) Then
                DialogService.Instance.ShowMsg("Parameter-Prüfung: Parameter ""InvoiceDirectory"" fehlt.", "CodexZUGFeRDTool", MsgButton.OK, MsgImage.Error, MsgResult.None)
                Return -1
            End If

            ' With an empty InvoiceXML, Path.Combine returns the directory itself, and File.Exists
            ' is False for a directory, so the not-found message appears.
            Dim strInvoice = System.IO.Path.Combine(AppSettings.InvoiceDirectory, AppSettings.InvoiceXML)
            If Not System.IO.File.Exists(strInvoice) Then
                DialogService.Instance.ShowMsg("Datei " & strInvoice & " nicht gefunden.", "CodexZUGFeRDTool", MsgButton.OK, MsgImage.Error, MsgResult.None)
                Return -1
            End If

            Dim strProjektdaten = System.IO.Path.Combine(AppSettings.InvoiceDirectory, AppSettings.ProjektDatenXML)
            If Not System.IO.File.Exists(strProjektdaten) Then
                DialogService.Instance.ShowMsg("Datei " & strProjektdaten & " nicht gefunden.", "CodexZUGFeRDTool", MsgButton.OK, MsgImage.Error, MsgResult.None)
                Return -1
            End If

            strAction = "Lese Projektdaten"

            Dim projData = ProjektdatenXMLReader.ReadAttachments(strProjektdaten)

            If projData.Count > 0 Then
                ' Factur-X erstellen:

                ' Workaround:
                ' Weil Factur-X die vorhandene invoice.xml überschreibt, lege ich eine Kopie an:

                strAction = "Erstelle Kopie invoice.xml"

                Dim strNewInvoice = System.IO.Path.Combine(AppSettings.InvoiceDirectory, "Kopie_Invoice.xml")
                System.IO.File.Copy(strInvoice, strNewInvoice, True)

                strAction = "Öffne invoice.xml"

                Dim objInvoiceDescriptor = InvoiceDescriptor.Load(strInvoice)

                strAction = "Schreibe Attachments"

                For Each projektDatenAttachements As AttachementDocument In projData
                    ' Type codes other than 916, 130 and 50 are not added.
                    Select Case projektDatenAttachements.TypeCode

                        Case "916"
                            ' Only in XRECHNUNG mode, in any casing, is the file content embedded;
                            ' other modes add the reference with its file name but no bytes.
                            If AppSettings.Modus.ToUpper = "XRECHNUNG" Then
                                Dim strAttachementFileName = System.IO.Path.Combine(AppSettings.InvoiceDirectory, projektDatenAttachements.Filename)
                                If Not System.IO.File.Exists(strAttachementFileName) Then
                                    ' A missing attachment file is skipped without a message.
                                    Continue For
                                Else
                                    Dim byteData As Byte()

                                    Using fs As System.IO.Stream = System.IO.File.OpenRead(strAttachementFileName)
                                        byteData = Common.VB.Classes.StreamHelper.CreateByteArrayFromStream(fs)
                                    End Using
                                    objInvoiceDescriptor.AddAdditionalReferencedDocument(projektDatenAttachements.Id,
                                                                                     projektDatenAttachements.TypeCode,
                                                                                     Nothing,
                                                                                     projektDatenAttachements.Name,
                                                                                     Nothing,
                                                                                     byteData,
                                                                                     projektDatenAttachements.Filename)
                                End If
                            Else
                                objInvoiceDescriptor.AddAdditionalReferencedDocument(projektDatenAttachements.Id,
                                                                                 projektDatenAttachements.TypeCode,
                                                                                 Nothing,
                                                                                 projektDatenAttachements.Name,
                                                                                 Nothing,
                                                                                 Nothing,
                                                                                 projektDatenAttachements.Filename)
                            End If

                        Case "130"
                            If Not String.IsNullOrEmpty(projektDatenAttachements.ReferenceTypeCode) Then
                                Dim parseResult As s2industries.ZUGFeRD.ReferenceTypeCodes
                                ' TryParse accepts a member name or a numeric string; if the text
                                ' matches neither, parseResult keeps its default zero value, which
                                ' is then passed on.
                                [Enum].TryParse(projektDatenAttachements.ReferenceTypeCode, parseResult)
                                objInvoiceDescriptor.AddAdditionalReferencedDocument(projektDatenAttachements.Id,
                                                                                 projektDatenAttachements.TypeCode,
                                                                                 Nothing,
                                                                                 Nothing,
                                                                                 parseResult)
                            Else
                                objInvoiceDescriptor.AddAdditionalReferencedDocument(projektDatenAttachements.Id,
                                                                                 projektDatenAttachements.TypeCode)
                            End If

                        ' Like 130 without a reference type code, this records only the id and
                        ' type code.
                        Case "50"
                            objInvoiceDescriptor.AddAdditionalReferencedDocument(projektDatenAttachements.Id, projektDatenAttachements.TypeCode)
                    End Select
                Next

                strAction = "Speichere invoice.xml"

                ' Mode ZUGFERD in any casing saves with Profile.Basic; every other mode, including
                ' an empty one, uses Profile.XRechnung, both as version 2.3 to invoice.xml
                ' regardless of the InvoiceXML name.
                If AppSettings.Modus.ToUpper = "ZUGFERD" Then
                    ' zugferd
                    objInvoiceDescriptor.Save(IO.Path.Combine(AppSettings.InvoiceDirectory, "invoice.xml"), ZUGFeRDVersion.Version23, Profile.Basic, ZUGFeRDFormats.UNDEFINED)
                Else
                    'factur-x
                    objInvoiceDescriptor.Save(IO.Path.Combine(AppSettings.InvoiceDirectory, "invoice.xml"), ZUGFeRDVersion.Version23, Profile.XRechnung, ZUGFeRDFormats.UNDEFINED)
                End If

            End If

            Return 0
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "Fehler beim " & strAction, MsgButton.OK)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Removes, depth first, children whose InnerText is empty, except a direct child named
    ''' pstrElementNameFilter; the recursive call passes no filter, so deeper levels get no
    ''' exception. A null filter never equals a name.
    ''' </summary>
    Private Sub RemoveEmptyChildren(pNode As XmlNode, Optional pstrElementNameFilter As String = Nothing)
        If pNode.HasChildNodes Then
            ' Copied to a list first because RemoveChild changes the live ChildNodes collection.
            For Each node As XmlNode In pNode.ChildNodes.Cast(Of XmlNode)().ToList()
                ' A node whose descendants are all empty has empty InnerText and is removed whole
                ' rather than visited.
                If String.IsNullOrEmpty(node.InnerText) And Not node.Name.Equals(pstrElementNameFilter) Then
                    pNode.RemoveChild(node)
                Else
                    RemoveEmptyChildren(node)
                End If
            Next
        End If
    End Sub

End Module
