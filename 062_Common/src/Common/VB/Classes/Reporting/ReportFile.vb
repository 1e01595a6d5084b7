' Maps report-list entries between an XML file and ReportFile objects, each holding a module,
' section name, order number, display name, file path and default flag. ReadXML and WriteXML use
' the same six child elements under ReportFile nodes inside a ReportFiles root, so a list written
' by one can be read back by the other. Both order entries by module and then by order number.
' Numeric and boolean values go through XmlConvert, so the text does not depend on the current
' culture.
Namespace Common.VB.Classes.Reporting
Public Class ReportFile
    Public Property IsDefault As Boolean
    Public Property OrderId As Integer
    Public Property ReportFilePath As String
    Public Property ReportModul As String
    Public Property ReportModulSectionName As String
    Public Property ReportName As String


    Public Sub New()
    End Sub

    Public Sub New(pintOrderId As Integer, _
                   pstrReportName As String, _
                   pstrReportFilePath As String, _
                   pbolIsDefault As Boolean, _
                   pstrReportModul As String, _
                   pstrReportModulSectionName As String)
        Me.OrderId = pintOrderId
        Me.ReportName = pstrReportName
        Me.ReportFilePath = pstrReportFilePath
        Me.IsDefault = pbolIsDefault
        Me.ReportModul = pstrReportModul
        Me.ReportModulSectionName = pstrReportModulSectionName
    End Sub

    ''' <summary>
    ''' Returns an empty list, not Nothing, when the file is missing, so callers can iterate the
    ''' result without a check.
    ''' </summary>
    Public Shared Function ReadXML(pstrXMLFilePath As String) As List(Of ReportFile)
        Dim _ListeReportFiles As New List(Of ReportFile)

        ' Prüfen, ob Datei vorhanden ist
        If System.IO.File.Exists(pstrXMLFilePath) = False Then
            Return _ListeReportFiles
        End If

        ' Datei öffnen, Daten auslesen
        Dim _XDocument As XDocument = XDocument.Load(pstrXMLFilePath)
        ' Descendants finds ReportFile elements at any depth. Each one must carry all six child
        ' elements, because .Value is read on every element without a null check. IsDefault
        ' accepts the XmlConvert forms true, false, 1 and 0. The result is sorted by module and
        ' then by order number: entries (B,1), (A,2) and (A,1) come back as A/1, A/2, B/1.
        Dim _ReportFiles = _
            (From r In _XDocument.Descendants("ReportFile") _
            Select New ReportFile With { _
                .IsDefault = Xml.XmlConvert.ToBoolean(r.Element("IsDefault").Value), _
                .OrderId = Xml.XmlConvert.ToInt32(r.Element("OrderId").Value), _
                 .ReportFilePath = r.Element("ReportFilePath").Value, _
                 .ReportModul = r.Element("ReportModul").Value, _
                 .ReportModulSectionName = r.Element("ReportModulSectionName").Value, _
                 .ReportName = r.Element("ReportName").Value} _
            ).OrderBy(Function(r) r.ReportModul).ThenBy(Function(r) r.OrderId)
        _ListeReportFiles = _ReportFiles.ToList()

        Return _ListeReportFiles
    End Function

    Public Shared Sub WriteXML(pstrXMLFilePath As String, plisReportFiles As List(Of ReportFile), pbolAppend As Boolean)
        Dim _XDocument As XDocument
        Dim _Data As String
        Dim _ReportFilesNode As XElement
        ' When appending to an existing file, the loaded document is kept and the new entries go
        ' after those already in it, so the file as a whole is not re-sorted; ReadXML sorts again
        ' on load.
        If System.IO.File.Exists(pstrXMLFilePath) And pbolAppend = True Then
            _XDocument = XDocument.Load(pstrXMLFilePath)
            _ReportFilesNode = _XDocument.Element("ReportFiles")
        Else
            ' Without appending, or when the file does not exist yet, a new document is built with
            ' a timestamp comment and an empty root, and it replaces any existing file on Save.
            _XDocument = New XDocument()
            _ReportFilesNode = New XElement("ReportFiles")
            _XDocument.Add(New XComment("Datenaufbereitung Formular-Datei-Einträge aus WinReport (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")"))
            _XDocument.Add(_ReportFilesNode)
        End If

        ' Sorting by module and then by order number before writing means a fresh file lists its
        ' entries in the same order ReadXML returns them.
        Dim _ReportFiles = (From r In plisReportFiles Order By r.ReportModul, r.OrderId).ToList()
        Dim _ReportFileNode As XElement
        For Each _ReportFile In _ReportFiles
            _ReportFileNode = New XElement("ReportFile")
            _Data = _ReportFile.ReportModul
            _ReportFileNode.Add(New XElement("ReportModul", _Data))
            _Data = _ReportFile.ReportModulSectionName
            _ReportFileNode.Add(New XElement("ReportModulSectionName", _Data))
            ' XmlConvert writes the integer and the boolean (as lowercase true or false) in the
            ' form ReadXML parses back.
            _Data = Xml.XmlConvert.ToString(_ReportFile.OrderId)
            _ReportFileNode.Add(New XElement("OrderId", _Data))
            _Data = _ReportFile.ReportName
            _ReportFileNode.Add(New XElement("ReportName", _Data))
            _Data = _ReportFile.ReportFilePath
            _ReportFileNode.Add(New XElement("ReportFilePath", _Data))
            _Data = Xml.XmlConvert.ToString(_ReportFile.IsDefault)
            _ReportFileNode.Add(New XElement("IsDefault", _Data))
            _ReportFilesNode.Add(_ReportFileNode)
        Next

        ' The target folder is created first so Save does not fail on a missing directory;
        ' CreateDirectory does nothing if the folder already exists.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pstrXMLFilePath))
        _XDocument.Save(pstrXMLFilePath)
    End Sub

End Class

End Namespace
