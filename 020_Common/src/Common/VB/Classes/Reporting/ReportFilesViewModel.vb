' Presents a flat list of report files, grouped by module, for data binding. ReportFiles holds all
' entries, Modul picks one module, and ModulReportFiles shows that module's entries sorted by
' OrderId. The report name last selected in each module is kept in a case-insensitive dictionary
' and restored whenever the module or the list changes. The dictionary can be saved to and loaded
' from ISettings as a single text value. Setters raise PropertyChanged for each derived property
' they affect, and errors are shown in a message box instead of being thrown.
Imports System.Collections.ObjectModel
Imports Common.VB.Interfaces
Imports Common.VB.Dialogs

Namespace Common.VB.Classes.Reporting

    Public Class ReportFilesViewModel
        Inherits PropertyChangedBase

#Region " Consts "

        Public Const EmptyTextPropertyName As String = "EmptyText"
        Public Const IsEmptyPropertyName As String = "IsEmpty"
        Public Const IsModulSelectedPropertyName As String = "IsModulSelected"
        Public Const ModulPropertyName As String = "Modul"
        Public Const ModulReportFilesPropertyName As String = "ModulReportFiles"
        Public Const ReportFilesPropertyName As String = "ReportFiles"
        Public Const SelectedReportFilePropertyName As String = "SelectedReportFile"

#End Region ' Consts

#Region " Fields "

        Private _Modul As String = ""
        Private _ModulReportFiles As New ObservableCollection(Of ReportFile)
        Private _ReportFiles As New List(Of ReportFile)
        Private _SelectedReportFile As ReportFile
        ''' <summary>
        ''' Maps each module name to the ReportName last selected in it. Keys ignore case, so "Abc"
        ''' and "ABC" share one entry.
        ''' </summary>
        Private _SelectedReportFilesDict As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

#End Region ' Fields

#Region " Properties "

        Public ReadOnly Property EmptyText As String
            Get
                ' Returns the loading placeholder while the list is empty and "" once it has
                ' entries.
                If Not IsEmpty Then Return "" Else Return "wird geladen..."
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return _ReportFiles.Count = 0
            End Get
        End Property

        Public ReadOnly Property IsModulSelected As Boolean
            Get
                Return Not String.IsNullOrEmpty(_Modul)
            End Get
        End Property

        Public Property Modul As String
            Get
                Return _Modul
            End Get
            Set(value As String)
                Try
                    Dim orderedReportFiles As IOrderedEnumerable(Of ReportFile)
                    Dim strSelectedReportFile As String

                    ' Nothing is stored as "", which keeps IsModulSelected and the dictionary
                    ' lookups working.
                    _Modul = If(value, "")
                    OnPropertyChanged(ModulPropertyName)
                    OnPropertyChanged(IsModulSelectedPropertyName)
                    orderedReportFiles = _ReportFiles.Where(Function(rf As ReportFile) String.Equals(rf.ReportModul, _Modul, StringComparison.InvariantCultureIgnoreCase)).OrderBy(Function(rf As ReportFile) rf.OrderId)
                    ' The collection is cleared and refilled rather than replaced, so bound views
                    ' keep watching the same instance.
                    _ModulReportFiles.Clear()
                    orderedReportFiles.ToList.ForEach(Sub(rf As ReportFile)
                                                          _ModulReportFiles.Add(rf)
                                                      End Sub)
                    OnPropertyChanged(ModulReportFilesPropertyName)

                    ' Restores the remembered selection by report name and falls back to the first
                    ' entry. For example, with entries A (OrderId 1) and B (OrderId 2) and "B"
                    ' remembered, B is selected; with "C" remembered, A is selected. Setting
                    ' SelectedReportFile also writes the chosen name back to the dictionary.
                    strSelectedReportFile = String.Empty : _SelectedReportFilesDict.TryGetValue(_Modul, strSelectedReportFile)
                    SelectedReportFile = _ModulReportFiles.FirstOrDefault(Function(rf As ReportFile) String.Equals(rf.ReportName, strSelectedReportFile, StringComparison.InvariantCultureIgnoreCase))
                    If IsNothing(SelectedReportFile) And _ModulReportFiles.Count > 0 Then SelectedReportFile = _ModulReportFiles.Item(0)
                Catch ex As Exception
                    CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

                End Try
            End Set
        End Property

        Public ReadOnly Property ModulReportFiles As ObservableCollection(Of ReportFile)
            Get
                Return _ModulReportFiles
            End Get
        End Property

        Public Property ReportFiles As List(Of ReportFile)
            Get
                Return _ReportFiles
            End Get
            Set(value As List(Of ReportFile))
                _ReportFiles = value
                ' Running the Modul setter again with the current module rebuilds ModulReportFiles
                ' and the selection from the new list.
                Me.Modul = _Modul

                OnPropertyChanged(ReportFilesPropertyName)
                OnPropertyChanged(IsEmptyPropertyName)
                OnPropertyChanged(EmptyTextPropertyName)
            End Set
        End Property

        Public Property SelectedReportFile As ReportFile
            Get
                Return _SelectedReportFile
            End Get
            Set(value As ReportFile)
                Try
                    _SelectedReportFile = value

                    ' A Nothing selection leaves the remembered name untouched, so a module with
                    ' no entries keeps its stored choice.
                    If Not IsNothing(_SelectedReportFile) Then _SelectedReportFilesDict.Item(Me.Modul) = _SelectedReportFile.ReportName
                    OnPropertyChanged(SelectedReportFilePropertyName)
                Catch ex As Exception
                    CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

                End Try
            End Set
        End Property

#End Region ' Properties

#Region " Methods "

        ''' <summary>
        ''' Rebuilds the remembered selections from the SelectedReportFiles setting, which holds one
        ''' "module|report" pair per line. The dictionary is cleared first, so an empty setting
        ''' forgets all selections.
        ''' </summary>
        Public Sub LoadSelectedReportFiles(pSettings As ISettings, pstrSection As String)
            Dim strValue As String
            Dim strValues As List(Of String)

            Try
                _SelectedReportFilesDict.Clear()

                strValue = CStr(If(pSettings.ReadSetting(pstrSection, "SelectedReportFiles", GetType(String)), ""))
                If String.IsNullOrEmpty(strValue) Then Exit Sub
                ' Line breaks are turned into CR before splitting, so CRLF, LF and CR separators
                ' all work.
                strValue = strValue.Replace(ControlChars.CrLf, ControlChars.Cr).Replace(ControlChars.Lf, ControlChars.Cr)
                strValues = strValue.Split(ControlChars.Cr).ToList
                For Each strTemp As String In strValues
                    ' Only the first "|" separates key and value. For "Modul A|Report|1", InStr
                    ' gives 8, so the key is "Modul A" and the value is "Report|1".
                    Dim intInStr As Integer = InStr(strTemp, "|")
                    Dim strKey As String = Left(strTemp, intInStr - 1)
                    Dim strVal As String = Mid(strTemp, intInStr + 1)
                    _SelectedReportFilesDict.Item(strKey) = strVal
                Next
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

            End Try
        End Sub

        ''' <summary>
        ''' Writes each remembered pair as a "module|report" line, with lines joined by CRLF, into
        ''' the same setting that LoadSelectedReportFiles reads.
        ''' </summary>
        Public Sub SaveSelectedReportFiles(pSettings As ISettings, pstrSection As String)
            Dim strValue As String

            Try
                strValue = ""
                For Each kvp As KeyValuePair(Of String, String) In _SelectedReportFilesDict.ToList
                    If Not String.IsNullOrEmpty(strValue) Then strValue &= ControlChars.CrLf
                    strValue &= kvp.Key & "|" & kvp.Value
                Next
                pSettings.WriteSetting(pstrSection, "SelectedReportFiles", strValue)
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)

            End Try
        End Sub

#End Region ' Methods

    End Class

End Namespace
