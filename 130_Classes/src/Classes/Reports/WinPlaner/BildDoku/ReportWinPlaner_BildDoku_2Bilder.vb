' Picture-documentation report with two image slots. It reuses the shared BildDoku.xml data and
' the inherited GetFields and Print. It adds its own layout file and a 100 KB limit for image
' compression.
Namespace Classes.Reports.WinPlaner.BildDoku
    ''' <summary>
    ''' Drucken BildDoku 2Bilder
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ReportWinPlaner_BildDoku_2Bilder
        Inherits ReportWinPlaner_BildDokuBaseClass

#Region "Properties"
        ''' <summary>
        ''' Built on the first read of FormulaDefaultEntries and cached after that.
        ''' </summary>
        Private _FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)

        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner BildDoku_2Bilder" & " " & "WinReport" & ModulCollection.ModulWinPlaner_BildDoku_2Bilder
            End Get
        End Property

        ''' <summary>
        ''' Holds one "Standard" entry for WinPlaner\BildDoku_2Bilder.lst, under the section name
        ''' above.
        ''' </summary>
        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of Global.Common.VB.Classes.Reporting.ReportFile)
            Get
                If IsNothing(Me._FormulaDefaultEntries) Then
                    Me._FormulaDefaultEntries = New List(Of Global.Common.VB.Classes.Reporting.ReportFile)
                    Me._FormulaDefaultEntries.Add(New Global.Common.VB.Classes.Reporting.ReportFile(1, "Standard", IO.Path.Combine(Me.DefaultReportFilePath, "WinPlaner\BildDoku_2Bilder.lst"), True, ReportBaseClass.ModulCollection.ModulWinPlaner_BildDoku_2Bilder, Me.FormulaSection))
                End If

                Return Me._FormulaDefaultEntries
            End Get
        End Property

#End Region

#Region "Constructor"
        Public Sub New()

            MyBase.New()

            ' 100 * 1024 = 102400 bytes per image. The inherited Print passes this value to the
            ' compression helper when BilderKomprimieren is set.
            Me._MaxImgByteSize = 100 * 1024

        End Sub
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

            ' All BildDoku variants use the same default data file and differ only in layout and
            ' size limit.
            GetDefaultXML = IO.Path.Combine(Me.DefaultXMLFilePath, "WinPlaner\BildDoku.xml")

        End Function
#End Region

    End Class
End Namespace
