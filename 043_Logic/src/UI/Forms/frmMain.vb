' A Windows form for exporting company records into a folder of tab-separated files with an
' index.xml and a DTD. On load it fills the company name and location from the stored address, and
' sets the date range to the previous calendar year. The export button resolves each repository
' from the Ninject kernel and writes five files through WriteObjectToFile. It then calls
' CreateIndexFile, which reads those files back to count their rows, so it must run after all of
' them are written.
Imports System.IO
Imports Common.VB.Data.Repositories
Imports Common.VB.Data.Entities
Imports System.Reflection
Imports System.Text
Imports Common.VB.Dialogs
Imports Logic.Repository.Contracts
Imports Ninject

Namespace UI.Forms
Public Class frmMain

#Region "Member"

    ''' <summary>
    ''' Resolved once in the constructor. FirmenNr picks the exported company, and DataAccess feeds
    ''' the address repository on load.
    ''' </summary>
    Private _Configuration As Logic.Configuration.IConfiguration = Nothing

#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' Injected through the constructor and used on every export to resolve fresh repository
    ''' instances.
    ''' </summary>
    Private _Kernel As Ninject.IKernel = Nothing

#End Region

#Region "Konstruktor"
    Public Sub New(ByVal pKernel As Ninject.IKernel)

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me._Kernel = pKernel
        ' This must be set before Load fires, because the Load handler reads DataAccess from it.
        Me._Configuration = Me._Kernel.Get(Of Logic.Configuration.IConfiguration)()

    End Sub

#End Region

#Region "Ereignis-Behandlung"

#Region "Buttons"

    Private Sub Evt_btnClose_Click(sender As Object, e As System.EventArgs) Handles btnClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnExportPath_Click(sender As Object, e As System.EventArgs) Handles btnExportPath.Click
        Try
            Using dlg As New FolderBrowserDialog()
                dlg.Description = "Bitte wählen Sie das Export-Verzeichnis aus." & vbCrLf & "In dem Verzeichnis wird ein Verzeichnis mit dem Namen der Datenbank angelegt."
                ' On cancel the previously entered path stays unchanged.
                If (dlg.ShowDialog(Me) = DialogResult.OK) Then
                    Me.txtExportPath.Text = dlg.SelectedPath
                End If
            End Using
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnExport_Click(sender As Object, e As System.EventArgs) Handles btnExport.Click
        Try
            ' The lookup runs before the path check. FirstOrDefault yields Nothing when no company
            ' matches FirmenNr, and reading Firmenname below then throws into the Catch, which
            ' shows the error.
            Dim company As Data.Company = Me._Kernel.Get(Of ICompanyRepository).GetAll.Where(Function(c) c.RecordNr = Me._Configuration.FirmenNr).FirstOrDefault
            If String.IsNullOrEmpty(Me.txtExportPath.Text) Then
                MessageBox.Show("Bitte wählen Sie den Export-Pfad aus.")
                Return
            End If
            ' For example, path "D:\Export" and company name "Acme" give "D:\Export\Acme\Übergabe
            ' Ergebnisse". CreateDirectory also creates any missing parent folders.
            Dim dest As String = Path.Combine(Me.txtExportPath.Text, company.Firmenname, "Übergabe Ergebnisse")
            If Not Directory.Exists(dest) Then
                Directory.CreateDirectory(dest)
            End If

            Dim customers As Data.Customer() = Me._Kernel.Get(Of ICustomerRepository).GetAll
            Me.WriteObjectToFile(customers, Path.Combine(dest, "01_GDPDU_Abfrage_Kundendaten.csv"))

            Dim suppliers As Data.Supplier() = Me._Kernel.Get(Of ISupplierRepository).GetAll
            Me.WriteObjectToFile(suppliers, Path.Combine(dest, "02_GDPDU_Abfrage_Lieferantendaten.csv"))

            Dim taxGroups As Data.TaxGroup() = Me._Kernel.Get(Of ITaxGroupRepository).GetAll
            Me.WriteObjectToFile(taxGroups, Path.Combine(dest, "03_GDPDU_Abfrage_Steuergruppendetails.csv"))

            ' Both bounds are inclusive, so a booking dated exactly dtDateFrom or dtDateTo is
            ' exported. Customers, suppliers and tax groups are exported unfiltered.
            Dim invoices As Data.Invoice() = (From i In Me._Kernel.Get(Of IInvoiceRepository).GetAll Where i.Buchungsdatum >= Me.dtDateFrom.Value And i.Buchungsdatum <= Me.dtDateTo.Value).ToArray
            Me.WriteObjectToFile(invoices, Path.Combine(dest, "04_GDPDU_Abfrage_Ausgangsrechnungen.csv"))

            Dim creditNotes As Data.CreditNote() = (From c In Me._Kernel.Get(Of ICreditNoteRepository).GetAll Where c.Buchungsdatum >= Me.dtDateFrom.Value And c.Buchungsdatum <= Me.dtDateTo.Value).ToArray
            Me.WriteObjectToFile(creditNotes, Path.Combine(dest, "05_GDPDU_Abfrage_Ausgangsgutschriften.csv"))

            'Create Index-File
            Me.CreateIndexFile(dest, Me.txtFirmenName.Text, Me.txtOrt.Text, Me.txtKommentar.Text)

            'Create gdpdu-01-09-2004.dtd
            Using sw0 As StreamWriter = New StreamWriter(Path.Combine(dest, "gdpdu-01-09-2004.dtd"), False)
                ' The DTD text comes from the embedded resource and is written into the same
                ' folder as index.xml.
                sw0.WriteLine(Resources.Resources1.gdpdu_01_09_2004)
            End Using

            MessageBox.Show("Der GoBD-Export wurde erfolgreich durchgeführt.")
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Form"

#Region "Load"

    Private Sub Evt_frmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.txtFirmenName.Text = ""
            Me.txtOrt.Text = ""
            Dim strErr As String = ""
            Dim firmenAdresseRep As New FirmenAdresseRepository(Me._Configuration.DataAccess)
            Dim firmenAdresse As FirmenAdresse = firmenAdresseRep.Get(strErr)
            If Not String.IsNullOrEmpty(strErr) Then
                Dim strMsg = "Fehler beim Einlesen der Firmen-Adresse"
                ' Returning here skips the date defaults, so the pickers keep their designer
                ' values.
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strErr, "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
                Return
            End If
            If Not IsNothing(firmenAdresse) Then
                Me.txtFirmenName.Text = firmenAdresse.Name1
                ' PLZ "12345" with Ort "Musterstadt" gives "12345 Musterstadt". An empty Ort
                ' leaves only the PLZ, with no trailing space.
                Me.txtOrt.Text = firmenAdresse.PLZ & If(String.IsNullOrEmpty(firmenAdresse.Ort), "", " ") & firmenAdresse.Ort
            End If
            ' The range runs from January 1 to December 31 of the year before the current one.
            Me.dtDateFrom.Value = New DateTime(Date.Today.Year - 1, 1, 1)
            Me.dtDateTo.Value = New DateTime(Date.Today.Year - 1, 12, 31)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#End Region

#End Region

#Region "Methoden"

    Private Sub CreateIndexFile(ByVal pstrExportPath As String, ByVal pstrFirmenName As String, ByVal pstrOrt As String, ByVal pstrKommentar As String)
        ' The template must contain DataSupplier with Name, Location and Comment, and Table
        ' elements each with Name, Range/To and VariableLength/ColumnDelimiter. Otherwise Element
        ' returns Nothing and SetValue throws.
        Dim xDoc As XDocument = XDocument.Parse(Resources.Resources1.index)

        Dim xElemSupplier = xDoc.Root.Element("DataSupplier")
        xElemSupplier.Element("Name").SetValue(pstrFirmenName)
        xElemSupplier.Element("Location").SetValue(pstrOrt)
        xElemSupplier.Element("Comment").SetValue(pstrKommentar)

        For Each xElem As XElement In xDoc.Descendants("Table")
            Dim strFilename As String = xElem.Element("Name").Value
            ' Each Table Name must equal a file name written by the export, or ReadAllLines throws
            ' because the file does not exist.
            Dim lines As String() = File.ReadAllLines(Path.Combine(pstrExportPath, strFilename))
            ' The header line counts too, and the trailing empty line left by WriteLine is
            ' skipped. Three customers give 1 + 3 = 4, and an empty list gives 1.
            Dim recordcount As Integer = lines.Where(Function(strLine) Not String.IsNullOrEmpty(strLine)).Count
            xElem.Element("Range").Element("To").SetValue(recordcount)
            ' This records tab as the delimiter, matching what WriteObjectToFile writes.
            xElem.Element("VariableLength").Element("ColumnDelimiter").SetValue(vbTab)
        Next

        xDoc.Save(Path.Combine(pstrExportPath, "index.xml"))
    End Sub

    ''' <summary>
    ''' Builds the whole file in memory. A header row "#" plus the public property names comes
    ''' first, then one row per item led by a running number starting at 1, with columns in the same
    ''' order as the header.
    ''' </summary>
    Private Sub WriteObjectToFile(Of T)(ByVal pList As T(), ByVal pFilename As String)
        Dim intCount As Int32 = 0
        Dim prop As PropertyInfo = Nothing
        Dim props As PropertyInfo() = Nothing
        Dim sb As StringBuilder = Nothing

        sb = New StringBuilder
        sb.Append("#" & vbTab)
        props = GetType(T).GetProperties
        For j As Integer = 0 To props.Length - 1
            prop = props(j)
            sb.Append(prop.Name)
            ' The last column ends the line with CRLF, and every other column is followed by a
            ' tab.
            sb.Append(IIf(j = props.Length - 1, vbCrLf, vbTab))
        Next

        intCount = 1
        For Each item As T In pList
            sb.Append(CStr(intCount) & vbTab)
            For i As Integer = 0 To props.Length - 1
                prop = props(i)
                Dim strValue As Object = Nothing
                ' Only exact DateTime properties get the dd.MM.yyyy format. Nullable dates take
                ' the Else branch and use their default text.
                If prop.PropertyType Is GetType(DateTime) Then
                    strValue = CDate(prop.GetValue(item)).ToString("dd.MM.yyyy")
                Else
                    strValue = prop.GetValue(item)
                    If TypeOf strValue Is String Then
                        ' Line breaks and tabs would split a record or shift its columns, so each
                        ' becomes a space. CrLf is replaced first so it turns into one space, not
                        ' two, and "A\tB" becomes "A B".
                        strValue = CStr(strValue).Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " ").Replace(vbTab, " ")
                    End If
                End If
                ' A Nothing value appends nothing, which leaves an empty field between the tabs.
                sb.Append(strValue)
                sb.Append(IIf(i = props.Length - 1, vbCrLf, vbTab))
            Next
            intCount = intCount + 1
        Next
        Using sw As StreamWriter = New StreamWriter(pFilename, False)
            ' WriteLine adds a newline after the final CRLF, so the file ends with an empty line.
            sw.WriteLine(sb.ToString)
        End Using
    End Sub

#End Region

End Class
End Namespace
