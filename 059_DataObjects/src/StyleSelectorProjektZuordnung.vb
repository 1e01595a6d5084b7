' Chooses a row style for a Telerik grid row based on the type of the bound item, building a fresh
' Style for GridViewRow on every call. Staff and vehicle/machine items get a default foreground
' and a "no assignment" tooltip when their project list is Nothing. Otherwise they get a Gainsboro
' background and a tooltip listing each project reference. Project items are shaded by whether
' they appear in the day planning and are shown in italics when not activated. Any other type gets
' a style with no setters, after a message box for unknown types.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports DataObjects

Public Class StyleSelectorProjektZuordnung
    Inherits StyleSelector

    Public Overrides Function SelectStyle(item As Object, Container As DependencyObject) As Style

        Dim newStyle As New Style

        ' Every branch returns this style, so each row receives a GridViewRow style even when no
        ' setter is added, as for DataObjectProjektStandard.
        newStyle = New Style(GetType(Telerik.Windows.Controls.GridView.GridViewRow))
        Dim rowitem = DirectCast(Container, Telerik.Windows.Controls.GridView.GridViewRow)

        If TypeOf item Is DataObjectMitarbeiter Then
            Dim objMitarbeiter = DirectCast(item, DataObjectMitarbeiter)

            ' Only Nothing counts as "no assignment". An empty but non-Nothing list takes the Else
            ' branch, so the row gets the grey background and a tooltip with just the header line.
            If IsNothing(objMitarbeiter.Projektbezüge) Then
                newStyle.Setters.Add(New Setter(Control.ForegroundProperty, New Media.SolidColorBrush(Settings.colorMitarbeiterDefault)))
                newStyle.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, "keine Projektzuordnung"))
            Else
                newStyle.Setters.Add(New Setter(Control.BackgroundProperty, New Media.SolidColorBrush(Colors.Gainsboro)))

                ' With references A and B the tooltip becomes "Projektzuordnung(en):", "A" and
                ' "B", each followed by a line break.
                Dim strToolTip = "Projektzuordnung(en):" + vbNewLine
                For Each strProjektbezug In objMitarbeiter.Projektbezüge
                    strToolTip &= strProjektbezug + vbNewLine
                Next

                newStyle.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, strToolTip))

            End If

        ElseIf TypeOf item Is DataObjectFahrzeugMaschine Then
            Dim objFahrzeugMaschine = DirectCast(item, DataObjectFahrzeugMaschine)

            If IsNothing(objFahrzeugMaschine.Projektbezüge) Then
                newStyle.Setters.Add(New Setter(Control.ForegroundProperty, New Media.SolidColorBrush(Settings.colorFahrzeugDefault)))
                newStyle.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, "keine Projektzuordnung"))
            Else
                newStyle.Setters.Add(New Setter(Control.BackgroundProperty, New Media.SolidColorBrush(Colors.Gainsboro)))

                Dim strToolTip = "Projektzuordnung(en):" + vbNewLine
                For Each strProjektbezug In objFahrzeugMaschine.Projektbezüge
                    strToolTip &= strProjektbezug + vbNewLine
                Next

                newStyle.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, strToolTip))

            End If

        ElseIf TypeOf item Is DataObjectProjekt Then
            Dim objProjekt = DirectCast(item, DataObjectProjekt)

            If objProjekt.InTagesplanung Then
                newStyle.Setters.Add(New Setter(Control.BackgroundProperty, New Media.SolidColorBrush(Colors.Gainsboro)))
                ' A Nothing tooltip means rows that are in the day planning show no tooltip at
                ' all.
                newStyle.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, Nothing))
            Else
                newStyle.Setters.Add(New Setter(Control.ForegroundProperty, New Media.SolidColorBrush(Settings.colorProjektDefault)))
                newStyle.Setters.Add(New Setter(FrameworkElement.ToolTipProperty, "keine Zuordnung in der Tagesplanung"))

            End If

            ' Font style is set independently of the planning state, so an inactive project in the
            ' planning gets both the grey background and italics.
            If objProjekt.Aktiviert Then
                newStyle.Setters.Add(New Setter(Control.FontStyleProperty, FontStyles.Normal))

            Else
                newStyle.Setters.Add(New Setter(Control.FontStyleProperty, FontStyles.Italic))
            End If

        ElseIf TypeOf item Is DataObjectProjektStandard Then

        Else
            MessageBox.Show("Unbekannter Typ in StyleSelectorProjektZuordnung.SelectStyle", "keine Konvertierung möglich.", MessageBoxButton.OK)
        End If

        Return newStyle

    End Function

End Class
