' Extends the Main window with a planning-view enum and a recursive search over the WPF visual
' tree, and defines deletion event arguments and a calendar style selector. The selector gives day
' buttons a day-of-week tooltip when holiday settings exist, then leaves style choice to the base
' class.
Imports System.ComponentModel
Imports System.Collections
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class Main
    Inherits Window

    Public Enum ViewPlanung

        Tagesplan = 1
        WochenplanProjekt = 2
        WochenplanMitarbeiter = 3

    End Enum

    ''' <summary>
    ''' Function to find all typed visual child controls
    ''' </summary>
    Public Shared Iterator Function FindVisualChildren(Of T As DependencyObject)(depObj As DependencyObject) As IEnumerable(Of T)

        ' A Nothing root yields an empty sequence, not an error.
        If depObj IsNot Nothing Then

            For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(depObj) - 1

                Dim child As DependencyObject = VisualTreeHelper.GetChild(depObj, i)

                If child IsNot Nothing AndAlso TypeOf child Is T Then

                    Yield CType(child, T)

                End If

                ' The search is depth-first. Each matching child is yielded before its own
                ' descendants. Nested iterators make each deeper level cost one more enumerator
                ' per yielded item.
                For Each childOfChild As T In FindVisualChildren(Of T)(child)

                    Yield childOfChild

                Next

            Next

        End If

    End Function

End Class

Public Class PrjDeleteWithFeedbackEventArgs
    Inherits EventArgs

    Public Property UserCanceled As Boolean
    Public Property DeleteWithDialog As Boolean

End Class

Class CalendarButtonStyleSelector
    Inherits StyleSelector

    ''' <summary>
    ''' initializes a new instance of <see cref="CalendarButtonStyleSelector"/>
    ''' </summary>
    Public Sub New()

    End Sub

    Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As System.Windows.DependencyObject) As System.Windows.Style

        ' Tooltips are only set while AppSettings.Feiertage is loaded; otherwise containers are
        ' left untouched.
        If Not IsNothing(AppSettings.Feiertage) Then

            Dim con As Control = TryCast(container, Control)

            If con IsNot Nothing Then

                Dim bc As Telerik.Windows.Controls.Calendar.CalendarButtonContent = TryCast(item, Telerik.Windows.Controls.Calendar.CalendarButtonContent)

                If bc.ButtonType = CType(1, Telerik.Windows.Controls.Calendar.CalendarButtonType) Then

                    con.ToolTip = New ToolTip With {.Content = bc.Date.DayOfWeek}

                End If

            End If

        End If

        ' Always returns the base selector's style, so the tooltip is only a side effect.
        Return MyBase.SelectStyle(item, container)

    End Function
End Class
