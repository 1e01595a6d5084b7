' Prepares and starts a photo documentation printout. The bindable properties hold the print
' module, notes, number, search term, compression flag and photo list. Drucken writes these into a
' timestamped XML file in the report temp folder and then starts the report tool with that file.
' WriteXMLFile_BildDoku is shared, so the XML can be produced without an instance. It expects each
' photo as a dictionary with the keys ImageFilePath, Note and RecordDate. Errors in either method
' are shown in a message box and are not passed to the caller.
Imports System.ComponentModel

Imports CommonWinArchiv.Classes

Imports Common.VB.Classes.Reporting
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Namespace CommonWinArchiv.Classes
	Public Class DruckParamBildDoku
		Inherits Common.VB.Classes.PropertyChangedBase
		Implements IDruckParam

#Region "Properties"
		''' <summary>
		''' These names are passed to OnPropertyChanged and equal the names of the properties they
		''' belong to.
		''' </summary>
		Public Const BildKomprimierungPropertyName As String = "BildKomprimierung"
		Public Const DruckModulPropertyName As String = "DruckModul"
		Public Const NotizenPropertyName As String = "Notizen"
		Public Const NrPropertyName As String = "Nr"
		Public Const PhotosPropertyName As String = "Photos"
		Public Const SuchbegriffPropertyName As String = "Suchbegriff"

		Private _BildKomprimierung As Boolean
		Private _DruckModul As String = ""
		Private _Notizen As String = ""
		Private _Nr As String = ""
		Private _Photos As New List(Of Dictionary(Of String, Object))
		Private _Suchbegriff As String = ""

		Public Property BildKomprimierung As Boolean
      Get
        Return _BildKomprimierung
      End Get
      Set(value As Boolean)
        ' The setter compares against the getter, so assigning the current value raises no
        ' notification. The string setters below do the same with String.Equals, where Nothing and
        ' an empty string count as different.
        If value <> BildKomprimierung Then
          _BildKomprimierung = value
          OnPropertyChanged(BildKomprimierungPropertyName)
        End If
      End Set
    End Property
    Public Property DruckModul As String Implements IDruckParam.DruckModul
      Get
        Return _DruckModul
      End Get
      Set(value As String)
        If Not String.Equals(value, DruckModul) Then
          _DruckModul = value
          OnPropertyChanged(DruckModulPropertyName)
        End If
      End Set
    End Property
    Public Property Notizen As String
      Get
        Return _Notizen
      End Get
      Set(value As String)
        If Not String.Equals(value, Notizen) Then
          _Notizen = value
          OnPropertyChanged(NotizenPropertyName)
        End If
      End Set
    End Property
    Public Property Nr As String
      Get
        Return _Nr
      End Get
      Set(value As String)
        If Not String.Equals(value, Nr) Then
          _Nr = value
          OnPropertyChanged(NrPropertyName)
        End If
      End Set
    End Property
    Public Property Photos As List(Of Dictionary(Of String, Object))
      Get
        Return _Photos
      End Get
      Set(value As List(Of Dictionary(Of String, Object)))
        ' Unlike the other setters, this one always notifies, even when the same list is assigned
        ' again; adding or removing items inside the list notifies nothing.
        _Photos = value
        OnPropertyChanged(PhotosPropertyName)
      End Set
    End Property
    Public Property Suchbegriff As String
      Get
        Return _Suchbegriff
      End Get
      Set(value As String)
        If Not String.Equals(value, Suchbegriff) Then
          _Suchbegriff = value
          OnPropertyChanged(SuchbegriffPropertyName)
        End If
      End Set
    End Property
#End Region

#Region "Functions"
    Public Sub Drucken(pstrReportFile As String) Implements IDruckParam.Drucken
      Try
        ' The name ends in a twelve-digit timestamp from year to second, so two prints in the same
        ' second get the same name, and WriteXMLFile_BildDoku deletes the older file first.
        Dim strXMLPath As String = WinReportHelper.TempPath & "\BildDoku_" & Date.Now.ToString("yyMMddHHmmss") & ".xml"

        ' WriteXMLFile_BildDoku catches and shows its own exceptions, so the report tool below is
        ' started even when writing the file failed.
        WriteXMLFile_BildDoku(strXMLPath, Me.Photos, Me.Notizen, Me.Nr, Me.Suchbegriff)

        ' Builds the command line as quoted key=value pairs. Modus=P and the window title are
        ' fixed, and BilderKomprimieren becomes 1 or 0 from BildKomprimierung.
        WinReportHelper.StartWinReport("Modul=""" & Me.DruckModul & """ Modus=P ReportFile=""" & pstrReportFile & """ XML=""" & strXMLPath & """ WinTitle=""Bilder-Dokumentation"" BilderKomprimieren=" + If(Me.BildKomprimierung, "1", "0"), False)
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      End Try
    End Sub
    Public Shared Sub WriteXMLFile_BildDoku(pstrXMLFilePath As String, plisPhotos As List(Of Dictionary(Of String, Object)), pstrNotizen As String, pstrNr As String, pstrSuchbegriff As String)
      Dim strProjektnummer As String = String.Empty

      ' With Nr 4711 and Suchbegriff Halle, the project text becomes "4711 (Halle)"; an empty or
      ' missing search term leaves just the number.
      Try
        ' Projektnummer und Suchbegriff zusammentragen
        strProjektnummer &= pstrNr + If(String.IsNullOrEmpty(pstrSuchbegriff), "", " (" & pstrSuchbegriff & ")")

        If (System.IO.File.Exists(pstrXMLFilePath)) Then IO.File.Delete(pstrXMLFilePath)

        Dim settings As New System.Xml.XmlWriterSettings()
        settings.Indent = True
        settings.IndentChars = ("   ")
        settings.Encoding = System.Text.Encoding.UTF8

        ' Creates the target folder if needed; CreateDirectory does nothing when the folder
        ' already exists.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(pstrXMLFilePath))

        Using writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(pstrXMLFilePath, settings)

          With writer
            .WriteStartDocument()
            .WriteComment($"Datenaufbereitung Bilder-Dokumentation ({Date.Now.ToString("dd.MM.yyyy, HH:mm")})")

            ' The output is one Report element holding Header (the notes), Projekt, and then one
            ' Image element per photo, each with Path, Description and RecordDate children.
            .WriteStartElement("Report")
            .WriteStartElement("Header")
            .WriteString(pstrNotizen)
            .WriteEndElement()

            .WriteStartElement("Projekt")
            .WriteString(strProjektnummer)
            .WriteEndElement()

            For Each photo In plisPhotos

              .WriteStartElement("Image")

              .WriteStartElement("Path")
              .WriteString(photo!ImageFilePath.ToString())
              .WriteEndElement()

              .WriteStartElement("Description")
              .WriteString(photo!Note.ToString)
              .WriteEndElement()

              ' A RecordDate of Nothing gives an empty RecordDate element; otherwise the date is
              ' written as dd.MM.yyyy. A missing dictionary key throws and is handled by the catch
              ' below.
              Dim RecordDate As Date? = CType(photo!RecordDate, Date?)
              Dim RecordDateS As String = If(RecordDate Is Nothing, "", RecordDate.Value.ToString("dd.MM.yyyy"))

              .WriteStartElement("RecordDate")
              .WriteString(RecordDateS)
              .WriteEndElement()

              .WriteEndElement() 'Image

            Next

            .WriteEndElement() 'Report

            ' Flush and Close run before the Using block ends, so the file is complete when
            ' Drucken hands its path to the report tool.
            .Flush()
            .Close()
          End With
        End Using

      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      End Try
    End Sub

#End Region

  End Class
End Namespace
