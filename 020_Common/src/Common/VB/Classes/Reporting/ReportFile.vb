' Holds one report-file entry and converts lists of entries to and from an XML file that has a
' ReportFiles root with one ReportFile element per entry. ReadXML and WriteXML use the same six
' child element names. Booleans and integers go through XmlConvert, so the text does not depend on
' the current culture. Both directions order the entries by ReportModul and then by OrderId.
Imports System.Xml
Imports System.Xml.Linq

Namespace Common.VB.Classes.Reporting

    Public Class ReportFile

#Region " Properties "

        Public Property IsDefault() As Boolean
        Public Property OrderId() As Integer
        Public Property ReportFilePath() As String
        Public Property ReportModul() As String
        Public Property ReportModulSectionName() As String
        Public Property ReportName() As String

#End Region ' Properties

#Region " Constructors "

        ''' <summary>
        ''' Creates a new, default object
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Creates an object using passed parameters
        ''' </summary>
        Public Sub New(pintOrderId As Integer, pstrReportName As String, pstrReportFilePath As String, pbolIsDefault As Boolean, pstrReportModul As String, pstrReportModulSectionName As String)
            OrderId = pintOrderId
            ReportName = pstrReportName
            ReportFilePath = pstrReportFilePath
            IsDefault = pbolIsDefault
            ReportModul = pstrReportModul
            ReportModulSectionName = pstrReportModulSectionName
        End Sub

#End Region ' Constructors

#Region " Methods "

        ''' <summary>
        ''' Returns an empty list when the file does not exist. ReportFile elements are collected at
        ''' any depth, and each must carry all six child elements, because a missing one makes
        ''' .Value fail on Nothing. XmlConvert accepts "true", "false", "1" and "0" for IsDefault.
        ''' </summary>
        Public Shared Function ReadXML(pstrXMLFilePath As String) As List(Of ReportFile)
            Dim lisRfs As New List(Of ReportFile)

            If System.IO.File.Exists(pstrXMLFilePath) Then
                Dim xdoc = XDocument.Load(pstrXMLFilePath)
                lisRfs = xdoc.Descendants("ReportFile").Select(Function(r) New ReportFile() With {
                                                                            .IsDefault = XmlConvert.ToBoolean(r.Element("IsDefault").Value),
                                                                            .OrderId = XmlConvert.ToInt32(r.Element("OrderId").Value),
                                                                            .ReportFilePath = r.Element("ReportFilePath").Value,
                                                                            .ReportModul = r.Element("ReportModul").Value,
                                                                            .ReportModulSectionName = r.Element("ReportModulSectionName").Value,
                                                                            .ReportName = r.Element("ReportName").Value}).OrderBy(Function(r) r.ReportModul).ThenBy(Function(r) r.OrderId).ToList
            End If

            Return lisRfs
        End Function

        ''' <summary>
        ''' Writes the given entries sorted by module and OrderId. If pbolAppend is set and the file
        ''' exists, the entries are added after those already under its ReportFiles root, so only
        ''' the new batch is sorted. Otherwise the file is replaced by a new document headed by a
        ''' timestamp comment.
        ''' </summary>
        Public Shared Sub WriteXML(pstrXMLFilePath As String, plisReportFiles As List(Of ReportFile), pbolAppend As Boolean)
            Dim elmRfs As XElement
            Dim elmRf As XElement
            Dim lisRfs As List(Of ReportFile)
            Dim strValue As String
            Dim xdoc As XDocument

            If System.IO.File.Exists(pstrXMLFilePath) And pbolAppend Then
                xdoc = XDocument.Load(pstrXMLFilePath)
                ' The existing file must have a ReportFiles root element; otherwise elmRfs is
                ' Nothing and adding the entries fails.
                elmRfs = xdoc.Element("ReportFiles")
            Else
                xdoc = New XDocument
                elmRfs = New XElement("ReportFiles")
                xdoc.Add(New XComment("Datenaufbereitung Formular-Datei-Einträge aus WinReport (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")"))
                xdoc.Add(elmRfs)
            End If

            lisRfs = plisReportFiles.OrderBy(Function(r) r.ReportModul).ThenBy(Function(r) r.OrderId).ToList
            For Each rf As ReportFile In lisRfs
                elmRf = New XElement("ReportFile")
                strValue = rf.ReportModul : elmRf.Add(New XElement("ReportModul", strValue))
                strValue = rf.ReportModulSectionName : elmRf.Add(New XElement("ReportModulSectionName", strValue))
                ' XmlConvert writes culture-independent text such as "12" and "true", which is
                ' exactly what ReadXML parses back.
                strValue = XmlConvert.ToString(rf.OrderId) : elmRf.Add(New XElement("OrderId", strValue))
                strValue = rf.ReportName : elmRf.Add(New XElement("ReportName", strValue))
                strValue = rf.ReportFilePath : elmRf.Add(New XElement("ReportFilePath", strValue))
                strValue = XmlConvert.ToString(rf.IsDefault) : elmRf.Add(New XElement("IsDefault", strValue))
                elmRfs.Add(elmRf)
            Next
            ' Creating the target directory first lets the method write into a folder that does
            ' not exist yet, and CreateDirectory does nothing when the folder is already there.
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(pstrXMLFilePath))
            xdoc.Save(pstrXMLFilePath)
        End Sub

#End Region ' Methods

    End Class

End Namespace
