' Turns Date values into short German labels for a day-by-day header (date, weekday name or
' initial, week number on Mondays, day, month on the first of a month), defines a work-free slot
' type for ScheduleView, and picks grid styles for DataObjectProjektPosition items. The date
' converters work one way only, because ConvertBack throws. Most of them hand non-Date input back
' unchanged, but GetKWShort answers with an empty string for non-Date input and for every day but
' Monday. GetDateMonth gives an empty string for dates that are not the first of a month. The
' style selectors keep no state between calls: each call builds a new Style whose setters depend
' on the item's Typ, Nummer, BL, TL, VM or NM values and on colors from Settings and My.Settings.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Globalization
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls
Imports System.Windows.Controls

Namespace Converters


  ''' <summary>
  ''' Klasse gibt aus einem Datum das ausgeschreibene Datum zurück.
  ''' </summary>
  Public Class GetDateLong : Implements IValueConverter

    ''' <summary>
    ''' The culture argument is not used. The custom format pads day and month to two digits, cuts
    ''' the year to its last two digits and keeps the dots as literal characters. A leading space
    ''' goes in front, so day 3 of month 11 gives " 03.11." followed by the two-digit year.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      If TypeOf (value) Is Date Then
        Dim dat As Date = CType(value, Date)
        Return String.Concat(Space(1), dat.ToString("dd.MM.yy"))
      Else
        Return value
      End If

    End Function

    ''' <summary>
    ''' Throws on any call, so this converter only works in bindings that never write back, such as
    ''' OneWay or OneTime bindings.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class

  ''' <summary>
  ''' Klasse gibt aus einem Datum oder Zeitangabe den Wochentag.
  ''' </summary>
  Public Class GetWeekDayLong : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      If TypeOf (value) Is Date Then
        ' Weekday without a second argument counts from Sunday, yielding 1 for Sunday through 7
        ' for Saturday; that is why Case 1 maps to Sonntag and Case 2 to Montag. All seven values
        ' have a branch, so the final Return is reached only for non-Date input.
        Select Case Weekday(CType(value, Date))
          Case 2
            Return "Montag"
          Case 3
            Return "Dienstag"
          Case 4
            Return "Mittwoch"
          Case 5
            Return "Donnerstag"
          Case 6
            Return "Freitag"
          Case 7
            Return "Samstag"
          Case 1
            Return "Sonntag"
        End Select
      End If

      ' sonst den Wert unverändert zurückgeben
      Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class


  ''' <summary>
  ''' Klasse gibt aus einem Datum die Kalenderwochenzahl zurück.
  ''' </summary>
  Public Class GetKWShort : Implements IValueConverter

    ''' <summary>
    ''' Only Mondays produce text, so a row of day headers shows the week number once per week.
    ''' Weeks start on Monday, and week 1 is the first week with at least four days in the new year,
    ''' so the Monday of week 12 yields "12.". Every other day and every non-Date value yield an
    ''' empty string, not the input.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      Try
        If TypeOf (value) Is Date Then
          Dim tDat As Date = CType(value, Date)
          If Weekday(tDat) = 2 Then
            Return DatePart(DateInterval.WeekOfYear, tDat, FirstDayOfWeek.Monday, Microsoft.VisualBasic.FirstWeekOfYear.FirstFourDays).ToString() & "."
          End If
        End If

        ' sonst nichts ausgeben
        Return ""
      Catch ex As Exception

      End Try

      ' Reached only when the Try block throws; the exception is dropped and the binding gets
      ' Nothing.
      Return Nothing
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class


  ''' <summary>
  ''' Klasse gibt aus einem Datum oder Zeitangabe den Wochentag.
  ''' </summary>
  Public Class GetWeekDay : Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      If TypeOf (value) Is Date Then
        ' The initials are not unique: Monday and Wednesday both give "M", Tuesday and Thursday
        ' "D", Saturday and Sunday "S", so the letter alone cannot be mapped back to one day.
        Select Case Weekday(CType(value, Date))
          Case 2
            Return "M"
          Case 3
            Return "D"
          Case 4
            Return "M"
          Case 5
            Return "D"
          Case 6
            Return "F"
          Case 7
            Return "S"
          Case 1
            Return "S"
        End Select
      End If

      ' sonst den Wert unverändert zurückgeben
      Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class


  ''' <summary>
  ''' Klasse gibt aus einem Datum den Tagesteil zurück.
  ''' </summary>
  Public Class GetDateDay : Implements IValueConverter

    ''' <summary>
    ''' "dd" pads the day to two digits, so day 7 becomes "07."; non-Date values pass through
    ''' unchanged.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
      If TypeOf (value) Is Date Then
        Dim dat As Date = CType(value, Date)
        Return dat.ToString("dd") & "."
      Else
        Return value
      End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
      Throw New NotImplementedException()
    End Function
  End Class


    ''' <summary>
    ''' Klasse gibt aus einem Datum am Monatsersten den Monatsteil zurück.
    ''' </summary>
    Public Class GetDateMonth : Implements IValueConverter

        ''' <summary>
        ''' Labels only the first day of a month, so the month appears once per month in a row of
        ''' days. On day 1 of month 4 the result is "04.", and on any other day it is an empty
        ''' string. Non-Date values pass through unchanged.
        ''' </summary>
        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
            If TypeOf (value) Is Date Then
                Dim dat As Date = CType(value, Date)
                If DatePart(DateInterval.Day, dat) = 1 Then
                    Return dat.ToString("MM") & "."
                Else
                    Return ""
                End If
            Else
                Return value
            End If
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function
    End Class


#Region "ScheduleView"

  ''' <summary>
  ''' Klasse repräsentiert einen arbeitsfreien Zeitslot.
  ''' </summary>
  Public Class NoWorkSlot : Inherits Slot

    ''' <summary>
    ''' The range is handed to Slot as given; no state is added, so the type alone sets these slots
    ''' apart from plain slots.
    ''' </summary>
    Public Sub New(ByVal start As DateTime, ByVal [end] As DateTime)
      MyBase.New(start, [end])
    End Sub

    ''' <summary>
    ''' Creating a NoWorkSlot rather than a plain Slot keeps the subclass type on copies;
    ''' CopyFrom(Me) then takes over the remaining settings of this slot onto the clone.
    ''' </summary>
    Public Overrides Function Copy() As Slot
      Dim clone As New NoWorkSlot([Start], [End])
      clone.CopyFrom(Me)
      Return clone
    End Function

  End Class


#End Region

End Namespace


Public Class StyleSelectorDummies : Inherits StyleSelector

  ''' <summary>
  ''' Builds a new cell style on every call. The item must be a DataObjectProjektPosition; a Nothing
  ''' item, any other type or any other error ends in the Catch and yields Nothing. Employee rows
  ''' with Nummer "9999" get a gainsboro background and navy text. Other employee rows get a
  ''' gainsboro background only when BL is set, and rows of other types get a style without setters.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Try

      Dim styConfig As Style = New Style
      ' InlineAssignHelper only assigns and returns its second argument, so the Style made on the
      ' line above is replaced by one whose TargetType is GridViewCell.
      styConfig = InlineAssignHelper(styConfig, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))

      Dim slot As DataObjects.DataObjectProjektPosition = item

      If slot.Typ = Settings.PositionTyp.Mitarbeiter Then
        If slot.Nummer = "9999" Then
          styConfig.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(Windows.Media.Colors.Gainsboro)))
          styConfig.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Windows.Media.Colors.Navy)))
        Else
          If slot.BL Then
            styConfig.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(Windows.Media.Colors.Gainsboro)))
          End If
        End If

      End If

      Return styConfig

    Catch ex As Exception

    End Try

    ' With Nothing returned, the element gets no style from this selector.
    Return Nothing
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class


Public Class StyleSelectorTyp : Inherits StyleSelector

  ''' <summary>
  ''' Row-level selector: the style targets GridViewRow and sets only the text color. The color is
  ''' the matching default in Settings for the numeric Typ value 0, 1 or 2, and any other Typ gives
  ''' a style with no setters. A failed cast of item, as for Nothing or another type, ends in the
  ''' Catch and returns Nothing.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Try

      Dim styBackground As Style = New Style
      styBackground = InlineAssignHelper(styBackground, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewRow)))

      Dim row As Telerik.Windows.Controls.GridView.GridViewRow = container


      Dim slot As DataObjects.DataObjectProjektPosition = item

      Select Case slot.Typ
        Case 0
          styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorMitarbeiterDefault)))
        Case 1
          styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorFahrzeugDefault)))
        Case 2
          styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorMaschineDefault)))

      End Select

      Return styBackground

    Catch ex As Exception

    End Try

    Return Nothing
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class


Public Class StyleSelectorBL : Inherits StyleSelector

  Private Property colorBLFalse As Object

  ''' <summary>
  ''' The brush is read from My.Settings on every call. Employee rows get it when BL is set and a
  ''' transparent background otherwise; rows of other types get no background setter, and any
  ''' exception leads to Nothing.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Try

      Dim styBackground As Style = New Style
      Dim colorBL As Brush = My.Settings.ProjektBLColor

      styBackground = InlineAssignHelper(styBackground, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))

      Dim slot As DataObjects.DataObjectProjektPosition = item

      If slot.Typ = Settings.PositionTyp.Mitarbeiter Then
        If slot.BL Then
          styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, colorBL))
        Else
          styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorTransparent)))
        End If
      End If

      Return styBackground

    Catch ex As Exception

    End Try

    Return Nothing
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class

Public Class StyleSelectorTL : Inherits StyleSelector

  ''' <summary>
  ''' Unlike the selectors above, this one has no Try, so an item that is not a
  ''' DataObjectProjektPosition raises the cast exception to the caller. TL is checked for rows of
  ''' every Typ: when set, the cell gets the ProjektTLColor brush, otherwise a transparent
  ''' background.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Dim styBackground As Style = New Style
    Dim colorTL As Brush = My.Settings.ProjektTLColor

    styBackground = InlineAssignHelper(styBackground, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))

    Dim slot As DataObjects.DataObjectProjektPosition = item
    If slot.TL Then
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, colorTL))
    Else
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorTransparent)))
    End If

    Return styBackground
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class


Public Class StyleSelectorZeitVM : Inherits StyleSelector

  ''' <summary>
  ''' Same pattern as the TL selector, driven by the VM flag; the VM and NM selectors share the
  ''' single ProjektVMNMColor brush, so both flags are shown in the same color.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Dim styBackground As Style = New Style
    Dim colorZeit As Brush = My.Settings.ProjektVMNMColor

    styBackground = InlineAssignHelper(styBackground, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))

    Dim slot As DataObjects.DataObjectProjektPosition = item
    If slot.VM Then
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, colorZeit))
    Else
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorTransparent)))
    End If

    Return styBackground
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class


Public Class StyleSelectorZeitNM : Inherits StyleSelector

  ''' <summary>
  ''' Counterpart of the VM selector for the NM flag, with the same brush and the same transparent
  ''' fallback; with no Try, a wrong item type throws to the caller.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Dim styBackground As Style = New Style
    Dim colorZeit As Brush = My.Settings.ProjektVMNMColor

    styBackground = InlineAssignHelper(styBackground, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))

    Dim slot As DataObjects.DataObjectProjektPosition = item
    If slot.NM Then
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, colorZeit))
    Else
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.BackgroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorTransparent)))
    End If

    Return styBackground
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class


Public Class StyleSelectorStd : Inherits StyleSelector

  ''' <summary>
  ''' Employee rows get the Settings.colorDefault text color; all other rows get a transparent
  ''' foreground, which makes the cell text invisible while the cell keeps its place.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Dim styBackground As Style = New Style

    styBackground = InlineAssignHelper(styBackground, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))


    Dim slot As DataObjects.DataObjectProjektPosition = item
    If slot.Typ = Settings.PositionTyp.Mitarbeiter Then
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorDefault)))
    Else
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Settings.colorTransparent)))
    End If

    Return styBackground
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class


Public Class StyleSelectorStdEdit : Inherits StyleSelector

  ''' <summary>
  ''' Employee rows keep the cell visible; for every other Typ the cell is Collapsed, so it takes no
  ''' space and cannot be used for input.
  ''' </summary>
  Public Overrides Function SelectStyle(ByVal item As Object, ByVal container As DependencyObject) As System.Windows.Style

    Dim styBackground As Style = New Style

    styBackground = InlineAssignHelper(styBackground, New Style(GetType(Telerik.Windows.Controls.GridView.GridViewCell)))


    Dim slot As DataObjects.DataObjectProjektPosition = item
    If slot.Typ = Settings.PositionTyp.Mitarbeiter Then
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.VisibilityProperty, Visibility.Visible))
    Else
      styBackground.Setters.Add(New System.Windows.Setter(System.Windows.Controls.Control.VisibilityProperty, Visibility.Collapsed))
    End If

    Return styBackground
  End Function

  Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
    target = value
    Return value
  End Function

End Class

''' <summary>
''' Convert/ConvertBack and Convert1/ConvertBack1 have the same bodies, but only Convert1 and
''' ConvertBack1 are bound to IValueConverter, so WPF bindings call those; the other two are reached
''' only by direct calls.
''' </summary>
Public Class BooleanToVisibilityConverter
  Implements IValueConverter

  Public Function Convert(ByVal value As Object, ByVal targetType As Type,
                          ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object
    ' CBool turns Nothing into False, giving Collapsed; a string such as "True" is parsed, while a
    ' value CBool cannot convert throws InvalidCastException to the binding.
    Return If(CBool(value), Visibility.Visible, Visibility.Collapsed)
  End Function

  Public Function ConvertBack(value As Object, targetType As Type,
                              parameter As Object, culture As System.Globalization.CultureInfo) As Object
    ' Only Visibility.Visible maps back to True; Hidden, Collapsed and any non-Visibility value
    ' give False.
    Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
  End Function

  Public Function Convert1(ByVal value As Object, ByVal targetType As Type,
                           ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
    ' Same rule as Convert: True, or anything CBool reads as True, gives Visible; everything else
    ' gives Collapsed.
    Return If(CBool(value), Visibility.Visible, Visibility.Collapsed)
  End Function

  Public Function ConvertBack1(value As Object, targetType As Type,
                               parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
    ' Reverse of Convert1; Hidden counts as False, so Hidden read back and converted again becomes
    ' Collapsed.
    Return TypeOf value Is Visibility AndAlso CType(value, Visibility) = Visibility.Visible
  End Function
End Class
