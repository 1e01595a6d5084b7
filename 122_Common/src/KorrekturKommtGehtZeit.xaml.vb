' Small dialog that asks which part of a time entry a correction applies to: the daily total hours
' or the clock-in/clock-out times. Each button stores its choice as an integer in DlgResult and
' closes the window, so the caller reads DlgResult after the dialog returns.
Imports System.Windows

Public Class KorrekturKommtGehtZeit

    '###################################################################################################################
    ' Der Dialog rückgabewert gibt an, auf welchen Bearbeitungsbereich sich diese Zeit bezieht (Pro Tag oder Kommt/Geht)
    '###################################################################################################################

    Enum DialogResultValue
        ''' <summary>
        ''' Cancel is 0, the Integer default, so closing the window without pressing a button also
        ''' reads as Cancel.
        ''' </summary>
        Cancel
        StundenGesamtChanged
        KommtGehtChanged
    End Enum

    ''' <summary>
    ''' Holds a DialogResultValue as a plain Integer, so callers compare it against the enum
    ''' members.
    ''' </summary>
    Private _DlgResult As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property DlgResult As Integer
        Get
            Return _DlgResult
        End Get
        Set(value As Integer)
            _DlgResult = value
        End Set
    End Property

    Private Sub Event_radbtnStunden_KommtGeht_Cancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnStunden.Click, radbtnKommtGeht.Click, radbtnCancel.Click
        Try
            ' Select Case True picks the first case whose reference check matches the button that
            ' raised the shared Click handler.
            Select Case True
                Case sender Is Me.radbtnCancel
                    Me._DlgResult = DialogResultValue.Cancel
                Case sender Is Me.radbtnStunden
                    Me._DlgResult = DialogResultValue.StundenGesamtChanged
                Case sender Is Me.radbtnKommtGeht
                    Me._DlgResult = DialogResultValue.KommtGehtChanged
            End Select
            Me.Close()
        Catch ex As Exception
            Call Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_KorrekturKommtGehtZeit_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
    End Sub
End Class
