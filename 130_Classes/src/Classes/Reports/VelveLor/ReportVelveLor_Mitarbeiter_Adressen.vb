' Supplies the settings an LLReportBaseClass report needs for the VelveLor Mitarbeiter_Adressen
' layout: a section key, a one-entry list of default layout files, a default XML path, and the
' field and variable data. GetFields does not call the base class. It fills a fresh DataSet
' straight from XML. GetVariables returns an empty dictionary.
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs

Imports System.IO


Namespace Classes.Reports.VelveLor
Public Class ReportVelveLor_Mitarbeiter_Adressen
    Inherits LLReportBaseClass

    Public Overrides ReadOnly Property FormulaSection As String
        Get
            ' The module value is appended with no separator, so each module constant gives a
            ' different key.
            Return "VelveLor Mitarbeiter_Adressen WinReport" & ModulCollection.ModulVelveLor_Mitarbeiter_Adressen
        End Get
    End Property

    Private _FormulaDefaultEntries As List(Of ReportFile)

    Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
        Get
            ' The list is built on the first read only. Later reads return the same list, so
            ' changes a caller makes to it persist for this instance.
            If IsNothing(_FormulaDefaultEntries) Then
                _FormulaDefaultEntries = New List(Of ReportFile)
                _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "VelveLor\Mitarbeiter_Adressen.lst"), True, ModulCollection.ModulVelveLor_Mitarbeiter_Adressen, FormulaSection))
            End If

            Return _FormulaDefaultEntries
        End Get

    End Property

#Region "Constructor"
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

    Public Overrides Function GetDefaultXML() As String
        Return Path.Combine(DefaultXMLFilePath, "VelveLor\Mitarbeiter_Adressen.xml")
    End Function

    Public Overrides Function GetFields() As Object
        Dim result = New DataSet

        Try
            Dim Data As New DataSet
            ' If the read fails, control goes to the catch and the caller gets the empty DataSet
            ' created above, never a partly filled one.
            Data.ReadXml(XML)

            result = Data
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return result
    End Function

    Public Overrides Function GetVariables() As Dictionary(Of String, Object)
        ' No report variables are defined. An empty dictionary is returned rather than Nothing.
        Dim result As New Dictionary(Of String, Object)

        Return result
    End Function

End Class
End Namespace
