' Container view model for a print dialog that holds a heading, a report file list and a print
' parameter view model. It keeps the list's Modul in step with the parameters' DruckModul: the
' constructor copies the initial value and then follows the model's change notifications.
' EingabeValidieren delegates to the parameter view model and shows its errors when validation
' fails.
Imports System.ComponentModel
Imports System.Windows
Imports Common.VB.Classes.Reporting
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports CommonWinArchiv.Classes


Namespace CommonWinArchiv.ViewModels
Public Class DruckParameterViewModel
    Inherits Common.VB.Classes.PropertyChangedBase

    Public Const DruckListenPropertyName As String = "DruckListen"
    Public Const DruckParamPropertyName As String = "DruckParam"
    Public Const UeberschriftPropertyName As String = "Ueberschrift"

    Private _DruckListen As ReportFilesViewModel
    Private _DruckParam As IDruckParamViewModel(Of IDruckParam)
    Private _Ueberschrift As String = ""

    Public ReadOnly Property DruckListen As ReportFilesViewModel
        Get
            Return _DruckListen
        End Get
    End Property

    Public ReadOnly Property DruckParam As IDruckParamViewModel(Of IDruckParam)
        Get
            Return _DruckParam
        End Get
    End Property

    Public ReadOnly Property Ueberschrift As String
        Get
            Return _Ueberschrift
        End Get
    End Property

    ''' <summary>
    ''' The sender is the parameter model, cast to IDruckParam; the literal "DruckModul" must match
    ''' that property's name. Exceptions are shown in a message box instead of propagating to
    ''' whoever raised the event.
    ''' </summary>
    Private Sub Evt_DruckParam_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Dim objDruckParam As IDruckParam = CType(sender, IDruckParam)
            Select Case e.PropertyName
                Case "DruckModul"
                    DruckListen.Modul = objDruckParam.DruckModul
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Public Sub New(ByVal pstrUeberschrift As String, ByVal pDruckListen As ReportFilesViewModel, ByVal pDruckParamVM As IDruckParamViewModel(Of IDruckParam))

        _Ueberschrift = pstrUeberschrift
        _DruckParam = pDruckParamVM
        _DruckListen = pDruckListen
        ' The initial value is copied before subscribing, because the handler reacts only to later
        ' changes.
        _DruckListen.Modul = _DruckParam.Model.DruckModul

        AddHandler _DruckParam.Model.PropertyChanged, AddressOf Evt_DruckParam_PropertyChanged

    End Sub

    Public Function EingabeValidieren() As Boolean

        ' On failure the user sees a generic prompt followed by the parameter view model's
        ' ValidationErrors, and False is returned.
        If Not DruckParam.Validate() Then
            MessageBox.Show("Bitte überprüfen Sie Ihre Eingaben." & vbNewLine & DruckParam.ValidationErrors, "Überprüfung der Druck-Einstellungen", MessageBoxButton.OK, MessageBoxImage.Information)
            Return False
        End If

        Return True

    End Function

End Class
End Namespace
