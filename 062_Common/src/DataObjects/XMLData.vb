' Writes XML files with XmlWriter for report and synchronisation output: a project and phase
' overview, a list of screenshot image paths, a single utilisation chart image, and project master
' rows from a DataSet. Each writer method builds the same indented UTF-8 settings, writes a header
' comment stamped with the current time, writes its element tree in one pass, and closes the
' writer inside a Using block. Any exception is caught and shown through CdMsgBox.ShowErr instead
' of being passed on, so callers cannot tell from the call whether the file was written.
Imports System.Xml
Imports CommonPlanBZP.DataObjects

Namespace DataObjects

    ''' <summary>
    ''' Holds one Datum with an integer AuslastungProz; it has no behaviour of its own.
    ''' </summary>
    Public Class DataObjectAuswertungAuslastung

        Public Property AuslastungProz As Integer
        Public Property Datum As Date

    End Class

End Namespace

Public Class XMLData

    ''' <summary>
    ''' Writes a Bauphasen root with one Projekt element per run of equal PrjNr values, each
    ''' followed by its Bauphase elements. The grouping only compares each row with the previous
    ''' one, so the list must be ordered by PrjNr; otherwise the same project appears in several
    ''' Projekt elements.
    ''' </summary>
    Public Shared Sub WriteXMLFile(ByVal pstrXMLFile As String, BauphasenReport As List(Of CommonPlanBZP.DataObjects.Bauphase))

        Try

            If System.IO.File.Exists(pstrXMLFile) Then
                System.IO.File.Delete(pstrXMLFile)
            End If

            Dim settings As New XmlWriterSettings()
            With settings
                .Indent = True
                .IndentChars = "   "
                .Encoding = System.Text.Encoding.UTF8
            End With

            ' An empty list gets a placeholder phase so the file still has one Projekt; the entry
            ' is added to the caller's list and stays there after the call.
            If BauphasenReport.Count = 0 Then
                BauphasenReport.Add(New CommonPlanBZP.DataObjects.Bauphase With {.PrjNr = "Testprojekt",
                                                                                 .Beginn = Date.Today,
                                                                                 .Ende = Date.Today,
                                                                                 .Bezeichnung = "Bezeichnung",
                                                                                 .MitarbeiterAnzahl = "1",
                                                                                 .Fremdleistung = False})
            End If

            Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
                With writer

                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Projektübersicht aus Bauzeitenplaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")
                    .WriteStartElement("Bauphasen")
                    ' Holds the PrjNr of the open Projekt element; empty means none is open yet,
                    ' so the first change opens one without closing anything.
                    Dim myAktPrjNr As String = ""
                    For Each m In BauphasenReport
                        If m.PrjNr <> myAktPrjNr Then
                            If myAktPrjNr.Length > 0 Then
                                .WriteEndElement()
                            End If
                            .WriteStartElement("Projekt")
                            myAktPrjNr = m.PrjNr

                            .WriteStartElement("PrjNr")
                            .WriteString(m.PrjNr)
                            .WriteEndElement()
                            .WriteStartElement("Kunde")
                            If m.Reparatur Then
                                .WriteString("")
                            Else
                                ' Repair projects get an empty Kunde; for all others the customer
                                ' comes from Main.GetKundeFromPrjNr.
                                .WriteString(Main.GetKundeFromPrjNr(m.PrjNr))
                            End If
                            .WriteEndElement()

                        End If


                        .WriteStartElement("Bauphase")

                        ' Farbe is always the text blau, whatever the phase.
                        .WriteStartElement("Farbe")
                        .WriteString("blau")
                        .WriteEndElement()

                        .WriteStartElement("Beginn")
                        ' Both dates use the pattern dd.MM.yy, two digits each for day, month and
                        ' year.
                        .WriteString(m.Beginn.ToString("dd.MM.yy"))
                        .WriteEndElement()

                        .WriteStartElement("Ende")
                        .WriteString(m.Ende.ToString("dd.MM.yy"))
                        .WriteEndElement()

                        .WriteStartElement("Bezeichnung")
                        .WriteString(m.Bezeichnung)
                        .WriteEndElement()
                        .WriteStartElement("MitarbeiterAnzahl")
                        ' Written as the constant text 0; the phase's MitarbeiterAnzahl is not
                        ' read.
                        .WriteString("0")
                        .WriteEndElement()

                        .WriteEndElement()

                    Next
                    ' Closes the last open Projekt; the next call closes the Bauphasen root.
                    .WriteEndElement()

                    .WriteEndElement()

                    .Flush()
                    .Close()
                End With
            End Using
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Writes a Report root holding a Variablen block with the heading, then one Image element with
    ''' a Path child for each image file, in list order; an empty list leaves only the heading.
    ''' </summary>
    Public Shared Sub WriteXMLFileScreenshot(ByVal pstrXMLFile As String, pstrÜberschrift As String, pstrZeitraum As String, pstrImageFiles As List(Of String))

        Try

            If System.IO.File.Exists(pstrXMLFile) Then
                System.IO.File.Delete(pstrXMLFile)
            End If

            Dim settings As New XmlWriterSettings()
            With settings
                .Indent = True
                .IndentChars = "   "
                .Encoding = System.Text.Encoding.UTF8
            End With

            Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
                With writer

                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung Projektübersicht aus Bauzeitenplaner (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")
                    .WriteStartElement("Report")

                    .WriteStartElement("Variablen")
                    .WriteStartElement("Ueberschrift")
                    .WriteString(pstrÜberschrift)
                    .WriteEndElement()
                    .WriteEndElement()

                    For Each m In pstrImageFiles
                        .WriteStartElement("Image")
                        .WriteStartElement("Path")
                        .WriteString(m)
                        .WriteEndElement()
                        .WriteEndElement()

                    Next
                    .WriteEndElement()

                    .Flush()
                    .Close()
                End With
            End Using
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' Writes a fixed heading and a single Image element whose text is the image path itself,
    ''' without the Path child used by WriteXMLFileScreenshot.
    ''' </summary>
    Public Shared Sub WriteXMLFile_Auslastung(ByVal pstrXMLFile As String, ByVal pstrImageFile As String)

        Try

            If System.IO.File.Exists(pstrXMLFile) Then
                System.IO.File.Delete(pstrXMLFile)
            End If

            Dim settings As New XmlWriterSettings()
            With settings
                .Indent = True
                .IndentChars = "   "
                .Encoding = System.Text.Encoding.UTF8
            End With

            Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
                With writer

                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung AuslastungJahresübersicht aus WinBZP (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")
                    .WriteStartElement("AuslastungJahresuebersicht")

                    .WriteStartElement("Ueberschrift")
                    .WriteString("Auslastung Jahresübersicht (in Prozent)")
                    .WriteEndElement()
                    .WriteStartElement("Image")
                    .WriteString(pstrImageFile)
                    .WriteEndElement()

                    .WriteEndElement()

                    .Flush()
                    .Close()
                End With
            End Using
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one Projekt per row of the DataSet's first table, with prefixed PrjNr, Suchbegriff
    ''' and customer number. Unlike the other writers it does not delete the file first;
    ''' XmlWriter.Create replaces an existing file at that path.
    ''' </summary>
    Public Shared Sub WriteXMLFile_SynchroData(ByVal pstrRegNrSynchro As String, ByVal pstrXMLFile As String, ByVal dsProjekte As DataSet)

        Try

            Dim settings As New XmlWriterSettings()
            With settings
                .Indent = True
                .IndentChars = "   "
                .Encoding = System.Text.Encoding.UTF8
            End With

            Using writer As XmlWriter = XmlWriter.Create(pstrXMLFile, settings)
                With writer

                    .WriteStartDocument()
                    .WriteComment("Datenaufbereitung für die Datensynchronisierung (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")")

                    .WriteStartElement("Projekte")

                    ' Only Tables(0) is read; any further tables in the DataSet are ignored.
                    For Each dt As DataRow In dsProjekte.Tables(0).Rows
                        ' Prefix R marks a row whose Reparatur column is true and P any other row,
                        ' so repair and normal projects with the same number stay distinct.
                        Dim myPrjNr As String = IIf(CBool(dt.Item("Reparatur")), "R", "P")

                        .WriteStartElement("Projekt")
                        .WriteStartElement("PrjNr")
                        .WriteString(myPrjNr + dt.Item("PrjNr"))
                        .WriteEndElement()

                        .WriteStartElement("Suchbegriff")
                        .WriteString(dt.Item("Suchbegriff"))
                        .WriteEndElement()

                        .WriteStartElement("KundeNr2")
                        ' A DBNull KundenNr becomes an empty element; the column is written under
                        ' the name KundeNr2.
                        .WriteString(IIf(IsDBNull(dt.Item("KundenNr")), "", dt.Item("KundenNr")))
                        .WriteEndElement()

                        .WriteEndElement()

                    Next
                    .WriteEndElement()

                    .Flush()
                    .Close()
                End With
            End Using
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

    End Sub


End Class
