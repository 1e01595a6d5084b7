' Two report definitions on the report base class: each names its formula section, a single
' default layout file and a default XML data file. The quarterly staff overview works in two
' passes: GetVariables derives the three months of the chosen quarter and creates per-day
' visibility, background colour and column width variables, plus an RTF legend built from the
' Legende table of the report XML. GetFields calls GetVariables itself and then colours every
' absence cell of Fehlzeiten through one relation per day column. The project hours report only
' links Projekt to ProjektTag by ProjektNr. On any exception both classes show an error box and
' return an empty result.
Imports System.IO
Imports Common.VB.Classes.Reporting


Namespace Classes.Reports.WinPlaner
    Public Class ReportWinPlaner_MitarbeiterUebersicht_Quartal
        Inherits LLReportBaseClass


        Public Overrides ReadOnly Property FormulaSection As String
            Get
                ' The section key is the fixed report name with the module constant appended
                ' directly, with no separator.
                Return "WinPlaner MitarbeiterUebersicht_Quartal WinReport" & ModulCollection.ModulWinPlaner_MitarbeiterUebersicht_Quartal
            End Get
        End Property

        Private _FormulaDefaultEntries As List(Of ReportFile)
        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                ' Built lazily on first read; every later read returns the same list instance.
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinPlaner\MitarbeiterUebersicht_Quartal.lst"), True, ModulCollection.ModulWinPlaner_MitarbeiterUebersicht_Quartal, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property


        Overrides Function GetDefaultXML() As String
            Return Path.Combine(DefaultXMLFilePath, "WinPlaner\MitarbeiterUebersicht_Quartal1.xml")
        End Function


        ''' <summary>
        ''' Fehlzeiten is expected to hold one code column per month and day (Mon1_Tag_1 to
        ''' Mon3_Tag_31) whose values match Legende.KuerzelId.
        ''' </summary>
        Overrides Function GetFields() As Object


            ' Stays an empty DataSet if anything below throws, so the report gets no tables rather
            ' than a partial set.
            Dim retval As Object = New DataSet
            Try
                Dim ds As DataSet = CType(MyBase.GetFields(), DataSet)

                'Relationen hinzufügen
                For m As Integer = 0 To 2
                    For t As Integer = 1 To 31
                        ' Names run from 1 to 93 as 31*m+t, e.g. month index 1, day 5 gives
                        ' Legende_Fehlzeiten_36; the lookup further down rebuilds the same name
                        ' from i and t.
                        Dim relName As String = "Legende_Fehlzeiten_" & (31 * m + t).ToString

                        ' With default constraints, adding the relation requires KuerzelId to be
                        ' unique and every non-null day value to exist in Legende, otherwise Add
                        ' throws.
                        Dim rel As DataRelation = New DataRelation(relName, ds.Tables("Legende").Columns("KuerzelId"), ds.Tables("Fehlzeiten").Columns("Mon" & (m + 1).ToString & "_Tag_" & t.ToString))
                        ds.Relations.Add(rel)
                    Next
                Next

                'Datenfelder Berechnen
                Dim variablen As Dictionary(Of String, Object) = GetVariables()
                Dim quartal As Integer = variablen("Quartal")
                Dim jahr As Integer = variablen("Jahr")
                Dim monate(2) As Integer
                For i As Integer = 0 To 2
                    ' Quarter 3 gives months 7, 8 and 9.
                    monate(i) = 3 * (quartal - 1) + i + 1
                Next
                Dim tageImMonat(2) As Integer
                For t As Integer = 0 To 2
                    tageImMonat(t) = Date.DaysInMonth(jahr, monate(t))
                Next

                For i As Integer = 0 To 2
                    For t As Integer = 1 To 31
                        Dim fieldname As String = "Mon" & (i + 1).ToString & "_Tag_" & t.ToString
                        ' All 93 colour columns are added, including days a short month lacks;
                        ' those cells get the hidden default colour.
                        ds.Tables("Fehlzeiten").Columns.Add(fieldname & "_Farbe", GetType(Integer))

                    Next
                Next

                For Each dr As DataRow In ds.Tables("Fehlzeiten").Rows
                    For i As Integer = 0 To 2
                        For t As Integer = 1 To 31
                            Dim col As String = "Mon" & (i + 1).ToString & "_Tag_" & t.ToString
                            ' Starts from the weekday colour from GetVariables: 0 for Sundays and
                            ' nonexistent days, grey for Saturdays, white otherwise.
                            Dim c As Integer = variablen(col & "_HintergrundFarbe")
                            If variablen(col & "_Sichtbar") Then
                                ' The code "None" means no absence, so the cell keeps its weekday
                                ' background.
                                If Not String.Equals(dr.Item(col), "None", StringComparison.InvariantCultureIgnoreCase) Then
                                    Dim drP As DataRow = dr.GetParentRow("Legende_Fehlzeiten_" & (31 * i + t).ToString)
                                    ' RGB packs the legend colour as red + green*256 + blue*65536,
                                    ' the same encoding as the weekday colours.
                                    c = RGB(drP("Rot"), drP("Gruen"), drP("Blau"))
                                End If
                            End If
                            dr.Item(col & "_Farbe") = c

                        Next
                    Next
                Next

                retval = ds
            Catch ex As Exception
                Global.Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try

            Return retval
        End Function


        Overrides Function GetVariables() As Dictionary(Of String, Object)
            Dim Retval As New Dictionary(Of String, Object)

            Try
                ' The base variables must already contain Quartal and Jahr; re-adding any key
                ' created below would make Add throw.
                Dim variablen As Dictionary(Of String, Object) = MyBase.GetVariables()

                Dim quartal As Integer = variablen("Quartal")
                Dim jahr As Integer = variablen("Jahr")
                Dim monate(2) As Integer
                For i As Integer = 0 To 2
                    monate(i) = 3 * (quartal - 1) + i + 1
                Next
                Dim tageImMonat(2) As Integer
                For t As Integer = 0 To 2
                    ' A quarter outside 1 to 4 gives a month outside 1 to 12, DaysInMonth throws,
                    ' and the caller receives an empty dictionary.
                    tageImMonat(t) = Date.DaysInMonth(jahr, monate(t))
                Next

                Dim sonntage(2) As Integer
                For m As Integer = 0 To 2
                    Dim AnzahlSonntage As Integer = 0
                    For tm As Integer = 1 To tageImMonat(m)
                        Dim zieldatum As New Date(jahr, monate(m), tm)
                        ' DayOfWeek value 0 is Sunday; Sundays are excluded from the printed days.
                        If zieldatum.DayOfWeek = 0 Then
                            AnzahlSonntage += 1
                        End If
                    Next
                    sonntage(m) = AnzahlSonntage
                Next


                ' Every possible day first defaults to hidden with colour 0; the second pass below
                ' only enables days that exist and are not Sundays.
                For mnr = 0 To 2

                    For tm As Integer = 1 To 31
                        Dim wde As String = "Mon" & (mnr + 1).ToString & "_Tag_" & tm.ToString
                        variablen.Add(wde & "_Sichtbar", False)
                        variablen.Add(wde & "_HintergrundFarbe", 0)
                    Next
                Next

                variablen.Add("SpaltenBreite_Tag", 3.0#)
                ' Each month's width is 3 per shown day, e.g. a 31-day month with 5 Sundays gives
                ' 3*26 = 78.
                variablen.Add("SpaltenBreite_Mon1", 3.0# * (tageImMonat(0) - sonntage(0)))
                variablen.Add("SpaltenBreite_Mon2", 3.0# * (tageImMonat(1) - sonntage(1)))
                variablen.Add("SpaltenBreite_Mon3", 3.0# * (tageImMonat(2) - sonntage(2)))

                For mnr = 0 To 2

                    For tm As Integer = 1 To 31
                        Dim wde As String = "Mon" & (mnr + 1).ToString & "_Tag_" & tm.ToString
                        If tm <= tageImMonat(mnr) Then
                            Dim zieldatum As New Date(jahr, monate(mnr), tm)
                            Dim wd As DayOfWeek = zieldatum.DayOfWeek
                            If Not wd = 0 Then
                                variablen(wde & "_Sichtbar") = True
                                ' Saturdays get light grey (215,215,215); Monday to Friday get
                                ' white.
                                variablen(wde & "_HintergrundFarbe") = If(wd = DayOfWeek.Saturday, RGB(215, 215, 215), RGB(255, 255, 255))
                            End If

                        End If

                    Next
                Next


                Dim ds As New DataSet
                ' The legend is read straight from the report XML, independently of the DataSet
                ' that GetFields builds.
                ds.ReadXml(Me.XML)
                Dim legende As New List(Of Dictionary(Of String, Object))


                For Each dr As DataRow In ds.Tables("Legende").Rows
                    If Not String.Equals(dr("KuerzelId"), "None", StringComparison.InvariantCultureIgnoreCase) Then
                        Dim newentry As New Dictionary(Of String, Object)
                        newentry.Add("Beschreibung", CStr(dr("Beschreibung")) & "")
                        newentry.Add("Rot", CInt(dr("Rot")))
                        newentry.Add("Gruen", CInt(dr("Gruen")))
                        newentry.Add("Blau", CInt(dr("Blau")))
                        legende.Add(newentry)
                    End If
                Next


                ' Sorting by description fixes the order used for both the colour table and the
                ' legend text, so index i+2 matches entry i.
                legende = legende.OrderBy(Function(d) CStr(d("Beschreibung"))).ToList
                Dim strFarben As String

                strFarben = "{\rtf1\ansi\ansicpg1252\deff0\nouicompat\deflang1031{\fonttbl{\f0\fnil\fcharset0 Arial;}}"
                ' Colour table index 1 is black for the text; legend colours therefore start at
                ' index 2.
                strFarben &= "{\colortbl ;\red0\green0\blue0;"
                For Each f In legende
                    strFarben &= "\red" & CInt(f.Item("Rot")).ToString()
                    strFarben &= "\green" & CInt(f.Item("Gruen")).ToString()
                    strFarben &= "\blue" & CInt(f.Item("Blau")).ToString()
                    strFarben &= ";"
                Next
                strFarben &= "}" & "{\*\generator Riched20 6.2.9200}\viewkind4\uc1 " &
                            "\pard\sl240\slmult1\cf1\highlight2\fs20 "
                For i As Integer = 0 To legende.Count - 1
                    If i > 0 Then strFarben &= ", "
                    ' Each entry is three highlighted spaces as a swatch, highlighting reset, then
                    ' "= description", with entries separated by commas.
                    strFarben &= "\highlight" & (i + 2).ToString & "   \highlight0  = " & CStr(legende(i)("Beschreibung"))

                Next
                strFarben &= "\cf0\lang7\par}"

                ' The finished RTF is passed to the layout as the variable LegendeRTFText.
                variablen.Add("LegendeRTFText", strFarben)

                Retval = variablen
            Catch ex As Exception
                Global.Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try

            Return Retval
        End Function

    End Class

    Public Class ReportWinPlaner_ProjektStundenNachweis
        Inherits LLReportBaseClass


        Public Overrides ReadOnly Property FormulaSection As String
            Get
                Return "WinPlaner ProjektStundenNachweis WinReport" & ModulCollection.ModulWinPlaner_ProjektStundenNachweis
            End Get
        End Property

        Private _FormulaDefaultEntries As List(Of ReportFile)
        Public Overrides ReadOnly Property FormulaDefaultEntries As List(Of ReportFile)
            Get
                If IsNothing(_FormulaDefaultEntries) Then
                    _FormulaDefaultEntries = New List(Of ReportFile)
                    _FormulaDefaultEntries.Add(New ReportFile(1, "Standard", Path.Combine(DefaultReportFilePath, "WinPlaner\ProjektStundenNachweis.lst"), True, ModulCollection.ModulWinPlaner_ProjektStundenNachweis, FormulaSection))
                End If
                Return _FormulaDefaultEntries
            End Get
        End Property


        Overrides Function GetDefaultXML() As String
            Return Path.Combine(DefaultXMLFilePath, "WinPlaner\ProjektStundenNachweis.xml")
        End Function


        Overrides Function GetFields() As Object


            ' Stays an empty DataSet if the base data or the relation fails.
            Dim retval As Object = New DataSet
            Try
                Dim ds As DataSet = CType(MyBase.GetFields(), DataSet)

                'Relationen hinzufügen
                Dim rel As DataRelation = New DataRelation("Projekt_ProjektTag", ds.Tables("Projekt").Columns("ProjektNr"), ds.Tables("ProjektTag").Columns("ProjektNr"))
                ds.Relations.Add(rel)

                retval = ds
            Catch ex As Exception
                Global.Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            End Try

            Return retval
        End Function


    End Class
End Namespace
