' Displays a text string through an inner TextBlock and colors and weights every case-insensitive
' occurrence of any of several search strings. Changing the text, the search strings, the enabled
' flag or the inline cap rebuilds the inlines through ApplyHighlightings. Changing the brush or
' font weight only patches runs already built. The rebuild marks highlighted runs with Tag True,
' and the two update methods rely on that mark to find them.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace Common.UserControls.HighlightingTextBlock
    Public Class HighlightingTextBlock
        ''' <summary>
        ''' Brush and font weight changes do not rebuild; their callbacks restyle the existing runs
        ''' whose Tag is True.
        ''' </summary>
        Public Shared ReadOnly HighlightBrushProperty As DependencyProperty = _
            DependencyProperty.Register("HighlightBrush", GetType(Brush), GetType(HighlightingTextBlock), _
                         New PropertyMetadata(Nothing, AddressOf Evt_HighlightBrush_DependencyPropertyChanged))

        Public Shared ReadOnly HighlightFontWeightProperty As DependencyProperty = _
            DependencyProperty.Register("HighlightFontWeight", GetType(FontWeight), GetType(HighlightingTextBlock), _
                         New PropertyMetadata(FontWeights.Normal, AddressOf Evt_HighlightFontWeight_DependencyPropertyChanged))

        Public Shared ReadOnly HighlightingEnabledProperty As DependencyProperty = _
            DependencyProperty.Register("HighlightingEnabled", GetType(Boolean), GetType(HighlightingTextBlock), _
                         New PropertyMetadata(True, AddressOf Evt_HighlightingEnabled_DependencyPropertyChanged))

        ''' <summary>
        ''' Entries are matched literally and without regard to case; the callback fires only when a
        ''' different collection is assigned, so adding items to the same instance does not refresh
        ''' the display.
        ''' </summary>
        Public Shared ReadOnly HighlightTextsProperty As DependencyProperty = _
            DependencyProperty.Register("HighlightTexts", GetType(IEnumerable(Of String)), GetType(HighlightingTextBlock), _
                         New PropertyMetadata(AddressOf Evt_HighlightTexts_DependencyPropertyChanged))

        ''' <summary>
        ''' Zero, the default, means no cap on the number of inlines; see the cap check in
        ''' ApplyHighlightings.
        ''' </summary>
        Public Shared ReadOnly MaxInlinesProperty As DependencyProperty = _
            DependencyProperty.Register("MaxInlines", GetType(Int32), GetType(HighlightingTextBlock), _
                         New PropertyMetadata(0, AddressOf Evt_MaxInlines_DependencyPropertyChanged))

        Public Shared ReadOnly TextProperty As DependencyProperty = _
            DependencyProperty.Register("Text", GetType(String), GetType(HighlightingTextBlock), _
                         New PropertyMetadata(AddressOf Evt_Text_DependencyPropertyChanged))

        'Properties
        Public Property HighlightBrush As Brush
            Get
                HighlightBrush = CType(GetValue(HighlightBrushProperty), Brush)
            End Get
            Set(ByVal value As Brush)
                SetValue(HighlightBrushProperty, value)
            End Set
        End Property

        Public Property HighlightFontWeight As FontWeight
            Get
                HighlightFontWeight = CType(GetValue(HighlightFontWeightProperty), FontWeight)
            End Get
            Set(ByVal value As FontWeight)
                SetValue(HighlightFontWeightProperty, value)
            End Set
        End Property

        Public Property HighlightingEnabled As Boolean
            Get
                HighlightingEnabled = CType(GetValue(HighlightingEnabledProperty), Boolean)
            End Get
            Set(ByVal value As Boolean)
                SetValue(HighlightingEnabledProperty, value)
            End Set
        End Property

        Public Property HighlightTexts As IEnumerable(Of String)
            Get
                HighlightTexts = CType(GetValue(HighlightTextsProperty), IEnumerable(Of String))
            End Get
            Set(ByVal value As IEnumerable(Of String))
                SetValue(HighlightTextsProperty, value)
            End Set
        End Property

        Public Property MaxInlines As Int32
            Get
                MaxInlines = CType(GetValue(MaxInlinesProperty), Int32)
            End Get
            Set(ByVal value As Int32)
                SetValue(MaxInlinesProperty, value)
            End Set
        End Property

        Public Property Text As String
            Get
                Text = CType(GetValue(TextProperty), String)
            End Get
            Set(ByVal value As String)
                SetValue(TextProperty, value)
            End Set
        End Property

        'Eventhandle
        Private Shared Sub Evt_HighlightBrush_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim obj As HighlightingTextBlock = d
            obj.UpdateHighlightBrush()
        End Sub

        Private Shared Sub Evt_HighlightFontWeight_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim obj As HighlightingTextBlock = d
            obj.UpdateHighlightFontWeight()
        End Sub

        ''' <summary>
        ''' Text, search strings, enabled flag and cap all affect which characters are marked or how
        ''' runs are split, so each of their callbacks rebuilds everything.
        ''' </summary>
        Private Shared Sub Evt_HighlightingEnabled_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim obj As HighlightingTextBlock = d
            obj.ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_HighlightTexts_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim obj As HighlightingTextBlock = d
            obj.ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_MaxInlines_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim obj As HighlightingTextBlock = d
            obj.ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_Text_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim obj As HighlightingTextBlock = d
            obj.ApplyHighlightings()
        End Sub

        Sub New()
            Call InitializeComponent()
        End Sub

        ''' <summary>
        ''' Rebuilds the inner TextBlock content: marks each matched character, then emits one Run
        ''' per stretch of equally marked characters, styling the marked ones with the highlight
        ''' values.
        ''' </summary>
        Private Sub ApplyHighlightings()
            ' With nothing to search or nothing to highlight, the plain text is shown without any
            ' tagged runs.
            If Not HighlightingEnabled _
            OrElse String.IsNullOrEmpty(Text) _
            OrElse IsNothing(HighlightTexts) _
            OrElse HighlightTexts.Count = 0 Then
                TextBlock.Text = Text
                Exit Sub
            End If

            Dim len As Integer = Text.Length
            ' One flag per character holding the union of all matches, so overlapping or adjacent
            ' hits from different search strings merge into one run.
            Dim overlaps(len - 1) As Boolean
            Dim i As Integer = 0
            Dim highlightFound As Boolean = False

            For Each txt As String In HighlightTexts
                ' Escaping makes regex metacharacters literal, so "a.b" matches only that exact
                ' text; entries must not be Nothing, as Regex.Escape rejects null.
                Dim pattern As String = RegularExpressions.Regex.Escape(txt)
                Dim matches As MatchCollection = RegularExpressions.Regex.Matches(Text, pattern, RegularExpressions.RegexOptions.IgnoreCase)

                If matches.Count > 0 Then
                    ' An empty entry yields zero-length matches, which set this flag but mark no
                    ' character; the text then ends up as a single unhighlighted run.
                    highlightFound = True

                    For Each match As Match In matches
                        ' Example: Text "Abcabc" with "bc" and "ca" marks indices 1 to 5, giving
                        ' runs "A" and "bcabc".
                        For i = match.Index To match.Index + match.Length - 1
                            overlaps(i) = True
                        Next
                    Next
                End If
            Next

            If highlightFound Then
                Dim isOverlap As Boolean

                ' Clearing is needed because runs are appended below; the plain-text branches
                ' replace the content by setting Text.
                TextBlock.Inlines.Clear()
                i = 0

                While i < len
                    ' Once the run count reaches one less than MaxInlines, the rest of the text
                    ' goes into one final unhighlighted run. With MaxInlines 3, two runs are built
                    ' normally and the third holds everything left. With MaxInlines 1, the whole
                    ' text is a single plain run.
                    If MaxInlines > 0 And TextBlock.Inlines.Count >= (MaxInlines - 1) Then
                        Dim run As New Documents.Run With {
                            .Text = Text.Substring(i),
                            .Foreground = TextBlock.Foreground,
                            .FontWeight = TextBlock.FontWeight,
                            .Tag = False
                        }
                        TextBlock.Inlines.Add(run)

                        i = len
                    Else
                        Dim sb As New StringBuilder
                        ' The first character's flag decides the kind of run; the loop then takes
                        ' characters until the flag changes or the text ends.
                        isOverlap = overlaps(i)

                        While i < len AndAlso overlaps(i) = isOverlap
                            sb.Append(Text(i))
                            i += 1
                        End While

                        Dim run As New Documents.Run With {
                            .Text = sb.ToString,
                            .Foreground = If(isOverlap, HighlightBrush, TextBlock.Foreground),
                            .FontWeight = If(isOverlap, HighlightFontWeight, TextBlock.FontWeight),
                            .Tag = isOverlap
                        }
                        TextBlock.Inlines.Add(run)
                    End If
                End While
            Else
                TextBlock.Text = Text
            End If
        End Sub

        ''' <summary>
        ''' Restyles only the highlighted runs in place; plain runs keep the foreground copied at
        ''' rebuild time.
        ''' </summary>
        Private Sub UpdateHighlightBrush()
            For Each inl As Inline In TextBlock.Inlines
                ' Runs created by setting TextBlock.Text have no Tag and are skipped, so this test
                ' also guards the CBool conversion.
                If Not IsNothing(inl.Tag) AndAlso CBool(inl.Tag) Then
                    inl.Foreground = HighlightBrush
                End If
            Next
        End Sub

        ''' <summary>
        ''' Like UpdateHighlightBrush, but applies the highlight font weight to the tagged runs.
        ''' </summary>
        Private Sub UpdateHighlightFontWeight()
            For Each inl As Inline In TextBlock.Inlines
                If Not IsNothing(inl.Tag) AndAlso CBool(inl.Tag) Then
                    inl.FontWeight = HighlightFontWeight
                End If
            Next
        End Sub
    End Class
End Namespace
