' Stand-in for AxSCHEDOCX2Lib.AxSchedOCX, the AxImp wrapper of the SchedOCX2 scheduler ActiveX control (a third-party
' .ocx that can't be had, and ActiveX doesn't run on Mono): a plain WinForms control with the members and events that
' 091 PlanerVorplanung uses. It draws one time scale (major row: weeks, minor row: days; DayWidth pixels a day) over
' one row per resource, with the time blocks as bars and the non-work days shaded. A double-click on the major or minor
' row raises TS0MajorDoubleClick / TS0MinorDoubleClick, one below the scale SchedBackDoubleClick, each with the date
' under the mouse; the mouse wheel scrolls the view by a week within TSDateTimeBeg..TSDateTimeEnd and raises
' TS0DateTimeViewChanged. Dates go in and out as strings in the current culture, as the control's BSTR properties do.
Imports System.ComponentModel

Namespace AxSCHEDOCX2Lib

    ''' <summary>
    ''' Derives from the WinForms Control, whereas the AxImp wrapper it imitates derives from
    ''' AxHost, so no ActiveX control is ever created here. OcxState is stored but never applied,
    ''' and BeginInit and EndInit do nothing instead of AxHost's own initialization handling.
    ''' </summary>
    Public Class AxSchedOCX
        Inherits Control
        Implements ISupportInitialize

        Public Const DayWidth As Integer = 20
        Public Const ResourceWidth As Integer = 140
        Public Const ScaleRowHeight As Integer = 18

        Private Class TimeBlock
            Public Resource As Short
            Public Beg As Date
            Public Days As Integer
            Public Bar As Short
            Public Text As String
        End Class

        Private _redraw As Boolean = True
        Private _beg, _end, _view As Date
        Private ReadOnly _resources As New List(Of String)
        Private ReadOnly _bars As New List(Of Color)
        Private ReadOnly _timeBlocks As New List(Of TimeBlock)
        ' weekly non-work days: weekday (Monday = 0) and length in days
        Private ReadOnly _nonWork As New List(Of KeyValuePair(Of Integer, Integer))
        Private _nonWorkColor As Color = SystemColors.ControlLight

        Public Event TS0DateTimeViewChanged(ByVal sender As Object, ByVal e As _DSchedOCXEvents_TS0DateTimeViewChangedEvent)
        Public Event TS0MajorDoubleClick(ByVal sender As Object, ByVal e As _DSchedOCXEvents_TS0MajorDoubleClickEvent)
        Public Event TS0MinorDoubleClick(ByVal sender As Object, ByVal e As _DSchedOCXEvents_TS0MinorDoubleClickEvent)
        Public Event SchedBackDoubleClick(ByVal sender As Object, ByVal e As _DSchedOCXEvents_SchedBackDoubleClickEvent)

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
            _beg = Date.Today : _end = _beg.AddMonths(1) : _view = _beg
        End Sub

        ''' <summary>The control's saved state; there is none to restore here.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property OcxState As AxHost.State

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Property Redraw As Boolean
            Get
                Return _redraw
            End Get
            Set(value As Boolean)
                _redraw = value
                If value Then Invalidate()
            End Set
        End Property

        Public Property TSDateTimeBeg(ByVal Index As Short) As String
            Get
                Return _beg.ToString()
            End Get
            Set(value As String)
                _beg = Date.Parse(value)
            End Set
        End Property

        Public Property TSDateTimeEnd(ByVal Index As Short) As String
            Get
                Return _end.ToString()
            End Get
            Set(value As String)
                _end = Date.Parse(value)
            End Set
        End Property

        Public Property TSDateTimeView(ByVal Index As Short) As String
            Get
                Return _view.ToString()
            End Get
            Set(value As String)
                _view = Date.Parse(value)
                If _redraw Then Invalidate()
            End Set
        End Property

        ''' <summary>The last moment shown: the view start plus the days that fit beside the resource column.</summary>
        Public ReadOnly Property TSDateTimeViewEnd(ByVal Index As Short) As String
            Get
                Return _view.AddDays(Math.Max(ClientSize.Width - ResourceWidth, 0) / DayWidth).ToString()
            End Get
        End Property

        Public Property ResMax As Short
            Get
                Return CShort(_resources.Count)
            End Get
            Set(value As Short)
                SetCount(_resources, value, "")
            End Set
        End Property

        Public Property BarsMax As Short
            Get
                Return CShort(_bars.Count)
            End Get
            Set(value As Short)
                SetCount(_bars, value, Color.Gray)
            End Set
        End Property

        Public Property TBMax As Short
            Get
                Return CShort(_timeBlocks.Count)
            End Get
            Set(value As Short)
                SetCount(_timeBlocks, value, Nothing)
            End Set
        End Property

        ''' <summary>Duration of a time block, "n Day(s)": n working days from its begin, non-work days not counted.</summary>
        Public Property TBDur(ByVal Index As Short) As String
            Get
                Return _timeBlocks(Index).Days & If(_timeBlocks(Index).Days = 1, " Day", " Days")
            End Get
            Set(value As String)
                _timeBlocks(Index).Days = Days(value)
                If _redraw Then Invalidate()
            End Set
        End Property

        Public Function AddResource(ByVal Index As Short, ByVal ResName As String, ByVal BarDefault As Short, ByVal User1 As String, ByVal User2 As String, ByVal User3 As String, ByVal User4 As String, ByVal LineHeight As Short, ByVal BackColor As UInteger, ByVal FontColor As UInteger, ByVal FontName As String, ByVal FontSizePercent As Short, ByVal FontBold As Boolean, ByVal FontItalic As Boolean) As Short
            _resources(Index) = ResName
            If _redraw Then Invalidate()
            Return Index
        End Function

        Public Function AddBar(ByVal Index As Short, ByVal Name As String, ByVal SizePercent As Short, ByVal OffsetPercent As Short, ByVal Color As UInteger, ByVal Pattern As Short, ByVal Adjustable As Short, ByVal TextPos As Short, ByVal TextField As Short, ByVal TextFormat As String, ByVal TextClip As Boolean, ByVal FontColor As UInteger, ByVal FontName As String, ByVal FontSizePercent As Short, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal BegSymbol As Short, ByVal BegType As Short, ByVal BegColor As UInteger, ByVal BegSizePercent As Short, ByVal BegOffsetPercent As Short, ByVal EndSymbol As Short, ByVal EndType As Short, ByVal EndColor As UInteger, ByVal EndSizePercent As Short, ByVal EndOffsetPercent As Short) As Short
            _bars(Index) = ColorTranslator.FromOle(CInt(Color))
            Return Index
        End Function

        Public Function AddTimeBlock(ByVal Index As Short, ByVal Resource As Short, ByVal Beg As String, ByVal [End] As String, ByVal Dur As String, ByVal Bar As Short, ByVal Group As Short, ByVal User1 As String, ByVal User2 As String, ByVal User3 As String, ByVal User4 As String) As Short
            _timeBlocks(Index) = New TimeBlock With {.Resource = Resource, .Beg = Date.Parse(Beg), .Days = Days(Dur), .Bar = Bar, .Text = User1}
            If _redraw Then Invalidate()
            Return Index
        End Function

        ''' <summary>A weekly non-work period: iFrequency is the weekday (Monday = 0), sDuration its length ("1 Day").</summary>
        Public Function NonWorkPeriodAdd(ByVal iFrequencyType As Short, ByVal iTimeUnit As Short, ByVal iFrequency As Short, ByVal sStarting As String, ByVal sEnding As String, ByVal sDuration As String, ByVal iAtWeekends As Short, ByVal iResource As Short, ByVal clrColor As UInteger) As Short
            _nonWork.Add(New KeyValuePair(Of Integer, Integer)(iFrequency, Days(sDuration)))
            _nonWorkColor = ColorTranslator.FromOle(CInt(clrColor))
            Return CShort(_nonWork.Count - 1)
        End Function

        ''' <summary>The moment under a point of the time scale or the chart body.</summary>
        Public Function PointToTime(ByVal X As Short, ByVal Y As Short) As String
            Return _view.AddDays((X - ResourceWidth) / DayWidth).ToString()
        End Function

        Private Function IsNonWork(ByVal day As Date) As Boolean
            Dim weekday As Integer = (CInt(day.DayOfWeek) + 6) Mod 7
            For Each p In _nonWork
                If (weekday - p.Key + 7) Mod 7 < p.Value Then Return True
            Next
            Return False
        End Function

        Private Shared Function Days(ByVal duration As String) As Integer
            Return CInt(Val(duration))
        End Function

        Private Shared Sub SetCount(Of T)(ByVal list As List(Of T), ByVal count As Integer, ByVal empty As T)
            If count < list.Count Then list.RemoveRange(count, list.Count - count)
            Do While list.Count < count
                list.Add(empty)
            Loop
        End Sub

        Private Function DayX(ByVal day As Date) As Single
            Return CSng(ResourceWidth + (day - _view).TotalDays * DayWidth)
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If Not _redraw Then Return
            Dim g = e.Graphics
            Dim top As Integer = 2 * ScaleRowHeight
            Dim viewEnd As Date = Date.Parse(TSDateTimeViewEnd(0))
            Dim day As Date = _view.Date
            Do While day <= viewEnd
                Dim x = DayX(day)
                If IsNonWork(day) Then
                    Using b As New SolidBrush(_nonWorkColor)
                        g.FillRectangle(b, x, top, DayWidth, Height - top)
                    End Using
                End If
                g.DrawRectangle(Pens.Gray, x, ScaleRowHeight, DayWidth, ScaleRowHeight)
                g.DrawString(day.Day.ToString(), Font, Brushes.Black, x + 1, ScaleRowHeight + 2)
                If day.DayOfWeek = DayOfWeek.Monday Then
                    g.DrawLine(Pens.Gray, x, 0, x, ScaleRowHeight)
                    g.DrawString(day.ToShortDateString(), Font, Brushes.Black, x + 2, 2)
                End If
                day = day.AddDays(1)
            Loop
            For Each tb In _timeBlocks
                If tb Is Nothing OrElse tb.Resource < 0 OrElse tb.Resource >= _resources.Count Then Continue For
                ' the block ends after its working days, non-work days in between are skipped
                Dim last As Date = tb.Beg.Date, left As Integer = tb.Days
                Do While left > 1 OrElse (left = 1 AndAlso IsNonWork(last))
                    If Not IsNonWork(last) Then left -= 1
                    last = last.AddDays(1)
                Loop
                Dim y = top + tb.Resource * ScaleRowHeight + 3
                Using b As New SolidBrush(If(tb.Bar >= 0 AndAlso tb.Bar < _bars.Count, _bars(tb.Bar), Color.Gray))
                    g.FillRectangle(b, DayX(tb.Beg.Date), y, DayX(last.AddDays(1)) - DayX(tb.Beg.Date), ScaleRowHeight - 6)
                End Using
            Next
            g.FillRectangle(SystemBrushes.Control, 0, 0, ResourceWidth, Height)
            For i As Integer = 0 To _resources.Count - 1
                g.DrawString(_resources(i), Font, Brushes.Black, 2, top + i * ScaleRowHeight + 2)
            Next
            g.DrawLine(Pens.Gray, 0, top, Width, top)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            If e.X < ResourceWidth Then Return
            Dim at As String = PointToTime(CShort(e.X), CShort(e.Y))
            If e.Y < ScaleRowHeight Then
                RaiseEvent TS0MajorDoubleClick(Me, New _DSchedOCXEvents_TS0MajorDoubleClickEvent(at, 0))
            ElseIf e.Y < 2 * ScaleRowHeight Then
                RaiseEvent TS0MinorDoubleClick(Me, New _DSchedOCXEvents_TS0MinorDoubleClickEvent(at, 0))
            Else
                RaiseEvent SchedBackDoubleClick(Me, New _DSchedOCXEvents_SchedBackDoubleClickEvent(at, CShort(e.X), CShort(e.Y)))
            End If
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim direction As Short = If(e.Delta < 0, 1S, -1S)
            Dim view As Date = _view.AddDays(7 * direction)
            If view < _beg OrElse view > _end Then Return
            _view = view
            Invalidate()
            RaiseEvent TS0DateTimeViewChanged(Me, New _DSchedOCXEvents_TS0DateTimeViewChangedEvent(_view.ToString(), direction, 0))
        End Sub
    End Class

    ' The arguments of the events, one class per event with one field per parameter, as AxImp makes them.
    Public Class _DSchedOCXEvents_TS0DateTimeViewChangedEvent
        Public dateTime As String
        Public direction As Short
        Public scrollType As Short
        Public Sub New(ByVal dateTime As String, ByVal direction As Short, ByVal scrollType As Short)
            Me.dateTime = dateTime : Me.direction = direction : Me.scrollType = scrollType
        End Sub
    End Class

    Public Class _DSchedOCXEvents_TS0MajorDoubleClickEvent
        Public dateTime As String
        Public tSMajor As Short
        Public Sub New(ByVal dateTime As String, ByVal tSMajor As Short)
            Me.dateTime = dateTime : Me.tSMajor = tSMajor
        End Sub
    End Class

    Public Class _DSchedOCXEvents_TS0MinorDoubleClickEvent
        Public dateTime As String
        Public tSMinor As Short
        Public Sub New(ByVal dateTime As String, ByVal tSMinor As Short)
            Me.dateTime = dateTime : Me.tSMinor = tSMinor
        End Sub
    End Class

    Public Class _DSchedOCXEvents_SchedBackDoubleClickEvent
        Public dateTime As String
        Public x As Short
        Public y As Short
        Public Sub New(ByVal dateTime As String, ByVal x As Short, ByVal y As Short)
            Me.dateTime = dateTime : Me.x = x : Me.y = y
        End Sub
    End Class

End Namespace
