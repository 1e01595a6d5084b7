' View model for the BildDoku print parameters, wrapping a DruckParamBildDoku model. It relays the
' model's DruckModul change notifications to the view, offers a choice of whether a header text
' comes from an RTF file, and starts an external editor on that file. Validate copies the RTF
' file's text into the model's Notizen when the RTF option is selected, then enables validation
' and refreshes all bindings; Validation requires a print module.
Imports System.ComponentModel
Imports System.Windows
Imports CommonWinArchiv.Classes
Imports Common.VB.Classes

Namespace CommonWinArchiv.ViewModels
Public Class DruckParamBildDokuViewModel
    Inherits Common.VB.Classes.ValidationBase
    Implements IDruckParamViewModel(Of DruckParamBildDoku)

    ''' <summary>
    ''' These names are used both for change notifications and by Validation, so they must match the
    ''' property names the view binds to.
    ''' </summary>
    Public Const DruckModulPropertyName As String = "DruckModul"
    Public Const SelectedHeaderTextOptionPropertyName As String = "SelectedHeaderTextOption"

    Private _HeaderTextFilePath As String
    Private _Model As DruckParamBildDoku
    Private _SelectedHeaderTextOption As Integer
    Private _VelvelorPathClient As String

    Public Property DruckModul() As String
        Get
            Return Model.DruckModul
        End Get
        Set(ByVal value As String)
            ' The setter raises no notification itself; the view is notified through the model's
            ' PropertyChanged, which Evt_Model_PropertyChanged forwards.
            If Not String.Equals(value, Me.DruckModul) Then
                Model.DruckModul = value
            End If
        End Set
    End Property

    Public ReadOnly Property HeaderTextFilePath As String
        Get
            Return _HeaderTextFilePath
        End Get
    End Property

    ''' <summary>
    ''' The array order matters: SelectedHeaderTextOption holds an index, where 0 is
    ''' EnumHeaderTextOption.RTFText and 1 is None.
    ''' </summary>
    Public ReadOnly Property HeaderTextOptions() As String()
        Get
            Return New String() {"aus Textbearbeitung (RTF)", "ohne"}
        End Get
    End Property

    Public ReadOnly Property Model() As DruckParamBildDoku Implements IDruckParamViewModel(Of DruckParamBildDoku).Model
        Get
            Return _Model
        End Get
    End Property

    ''' <summary>
    ''' The default value 0 means the RTF option is selected until the user changes it.
    ''' </summary>
    Public Property SelectedHeaderTextOption() As Integer
        Get
            Return _SelectedHeaderTextOption
        End Get
        Set(ByVal value As Integer)
            _SelectedHeaderTextOption = value
            OnPropertyChanged(SelectedHeaderTextOptionPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Exposes the base class Error text, which Validate also uses to decide success.
    ''' </summary>
    Public ReadOnly Property ValidationErrors As String Implements IDruckParamViewModel(Of DruckParamBildDoku).ValidationErrors
        Get
            Return Me.Error
        End Get
    End Property

    Public ReadOnly Property VelvelorPathClient As String
        Get
            Return _VelvelorPathClient
        End Get
    End Property

    ''' <summary>
    ''' Only DruckModul changes are forwarded; other model notifications are ignored here.
    ''' </summary>
    Private Sub Evt_Model_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case DruckParamBildDokuViewModel.DruckModulPropertyName
                OnPropertyChanged(DruckParamBildDokuViewModel.DruckModulPropertyName)
        End Select
    End Sub

    Public Sub New(ByVal pModel As DruckParamBildDoku, ByVal pstrHeaderTextFilePath As String, pstrVelvelorPathClient As String)
        Me._Model = pModel
        Me._HeaderTextFilePath = pstrHeaderTextFilePath
        Me._VelvelorPathClient = pstrVelvelorPathClient

        ' The subscription makes changes made directly on the model reach bindings on this view
        ' model.
        AddHandler Me._Model.PropertyChanged, AddressOf Evt_Model_PropertyChanged
    End Sub

    Public Sub StartWinRTFLight()

        ' The editor must be at VelvelorPathClient\WinRTF\WinRTFLight.exe. If it is missing, a
        ' message is shown and nothing starts.
        Dim strPfadWinRTFLight As String = VelvelorPathClient & "\WinRTF"
        If Not IO.File.Exists(strPfadWinRTFLight & "\WinRTFLight.exe") Then
            MessageBox.Show("Das Druckprogramm (WinRTFLight.exe) liegt nicht im Ordner: " & vbNewLine &
                                           strPfadWinRTFLight & " vor.",
                            "",
                            MessageBoxButton.OK, MessageBoxImage.Information)
            Exit Sub
        End If

        ' Example: with HeaderTextFilePath C:\x\kopf.rtf this yields RTF_ID="DateiSpeichern"
        ' DateiPfad="C:\x\kopf.rtf"; quoting keeps paths with spaces as one argument.
        Dim strArgs As String = "RTF_ID=""DateiSpeichern"" DateiPfad=""" & HeaderTextFilePath & """"
        Dim objP As New Process
        objP.StartInfo.FileName = strPfadWinRTFLight & "\WinRTFLight.exe"
        objP.StartInfo.Arguments = strArgs
        objP.StartInfo.CreateNoWindow = False
        ' The process is started without waiting, so the method returns while the editor runs; the
        ' saved file is read later in Validate.
        objP.Start()

    End Sub

#Region "Validation"

    Public Function Validate() As Boolean Implements IDruckParamViewModel(Of DruckParamBildDoku).Validate

        ' Notizen is cleared first so that choosing "ohne", or a missing file, removes text copied
        ' by an earlier validation.
        Model.Notizen = ""
        Dim strRTFText As String = ""

        ' If the file does not exist, the RTF option silently leaves Notizen empty.
        If SelectedHeaderTextOption = EnumHeaderTextOption.RTFText AndAlso IO.File.Exists(Me.HeaderTextFilePath) Then
            strRTFText = IO.File.ReadAllText(Me.HeaderTextFilePath)
            Model.Notizen = strRTFText
        End If

        ' Validation is enabled, then a notification with an empty name refreshes every binding,
        ' so error indicators appear only after the first Validate.
        ValidationEnabled = True
        Me.OnPropertyChanged(String.Empty)

        Return String.IsNullOrEmpty(Me.Error)
    End Function

    ''' <summary>
    ''' An empty property name means the whole object is checked; DruckModul is the only property
    ''' validated.
    ''' </summary>
    Public Overrides Function Validation(ByVal pstrPropertyName As String) As String
        Dim result As New List(Of String)

        If String.IsNullOrEmpty(pstrPropertyName) Or String.Equals(pstrPropertyName, DruckModulPropertyName) Then
            If String.IsNullOrEmpty(DruckModul) Then
                result.Add("Kein Format ausgewählt")
            End If
        End If

        ' Messages are joined with line breaks; an empty string means the property is valid.
        Return String.Join(vbNewLine, result)
    End Function

    ''' <summary>
    ''' The values are the indexes into HeaderTextOptions.
    ''' </summary>
    Private Enum EnumHeaderTextOption
        RTFText = 0
        None = 1
    End Enum

#End Region

End Class
End Namespace
