' Yearly absence overview report. It hands the tables read from its XML to the report unchanged
' and passes no variables. Any grouping therefore has to come from the XML content or from the
' layout file FehlzeitenJahresuebersicht.lst.
Imports System.Windows
Imports Common.VB.Dialogs
Imports Common

Namespace Classes.Reports.WinPlaner
    ''' <summary>
    ''' Gruppierte Fehlzeitenjahresübersicht
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ReportWinPlaner_FehlzeitenJahresuebersicht
        Inherits LLReportBaseClass

#Region "Properties"

        ''' <summary>
        ''' Built on the first read of FormulaDefaultEntries and cached after that.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner FehlzeitenJahresuebersicht" & " " & "WinReport" & ModulCollection.ModulWinPlaner_FehlzeitenJahresuebersicht
            End Get
        End Property

        ''' <summary>
        ''' Holds one "Standard" entry that points to WinPlaner\FehlzeitenJahresuebersicht.lst.
        ''' </summary>
        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
            Get
                If IsNothing(Me._FormulaDefaultEntries) Then
                    Me._FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
                    Me._FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(Me.DefaultReportFilePath, "WinPlaner\FehlzeitenJahresuebersicht.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_FehlzeitenJahresuebersicht, Me.FormulaSection))
                End If

                Return Me._FormulaDefaultEntries
            End Get
        End Property

#End Region

#Region "Constructor"


#End Region

#Region "Destructor"

#End Region

#Region "Methods"
        ''' <summary>
        ''' Liefert den Dateinamen des LL-Dokuments
        ''' </summary>
        ''' <returns>Filename</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetDefaultXML() As String

            ' Default data file is WinPlaner\FehlzeitenJahresuebersicht.xml, under
            ' DefaultXMLFilePath.
            GetDefaultXML = IO.Path.Combine(Me.DefaultXMLFilePath, "WinPlaner\FehlzeitenJahresuebersicht.xml")

        End Function

        ''' <summary>
        ''' Liefert das Datenset des LL-Dokuments zurück
        ''' </summary>
        ''' <returns>End-Dataset. Wenn etwas nicht stimmt Nothing</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetFields() As Object

            ' Returned only if reading fails, so an unreadable XML yields an empty DataSet after
            ' the error dialog.
            GetFields = New DataSet
            Try

                '----- Datenset filtern ---
                Dim ZeiterfassungDataset As New DataSet
                ' Loads whatever tables the current XML contains. There is no filtering, no extra
                ' relations and no columns added.
                ZeiterfassungDataset.ReadXml(Me.XML)
                Return ZeiterfassungDataset

            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Function

        ''' <summary>
        ''' Gibt Variablen zurück
        ''' </summary>
        ''' <returns>Dictionary mit Variablen</returns>
        ''' <remarks></remarks>
        Public Overrides Function GetVariables() As Dictionary(Of String, Object)
            ' No report variables are supplied. The dictionary is always empty.
            Dim out As New Dictionary(Of String, Object)

            Return out

        End Function
#End Region

    End Class


End Namespace
