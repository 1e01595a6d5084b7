' Shows a string in an inner TextBlock and picks out every case-insensitive occurrence of a set of
' search strings with a separate brush and font weight. A change to Text, HighlightTexts,
' HighlightingEnabled or MaxInlines rebuilds the inlines through ApplyHighlightings. A change to
' the brush or weight only restyles the runs already built. Each run's Boolean Tag is the shared
' state that tells the restyle methods which runs are highlighted.
Imports System.Text.RegularExpressions
Imports System.Windows

Namespace Common.VB.UserControls.HighlightingTextBlock
Public Class HighlightingTextBlock

#Region "DEPENDENCY PROPERTIES"

    Public Shared ReadOnly HighlightBrushProperty As DependencyProperty =
        DependencyProperty.Register(
            NameOf(HighlightBrush), GetType(Media.Brush), GetType(HighlightingTextBlock),
            New PropertyMetadata(Nothing, AddressOf Evt_HighlightBrush_DependencyPropertyChanged))

    Public Shared ReadOnly HighlightFontWeightProperty As DependencyProperty =
        DependencyProperty.Register(
            NameOf(HighlightFontWeight), GetType(FontWeight), GetType(HighlightingTextBlock),
            New PropertyMetadata(FontWeights.Normal, AddressOf Evt_HighlightFontWeight_DependencyPropertyChanged))

    Public Shared ReadOnly HighlightingEnabledProperty As DependencyProperty =
        DependencyProperty.Register(
            NameOf(HighlightingEnabled), GetType(Boolean), GetType(HighlightingTextBlock),
            New PropertyMetadata(True, AddressOf Evt_HighlightingEnabled_DependencyPropertyChanged))

    ''' <summary>
    ''' There is no default value, so this starts as Nothing, which ApplyHighlightings treats as
    ''' nothing to highlight.
    ''' </summary>
    Public Shared ReadOnly HighlightTextsProperty As DependencyProperty =
        DependencyProperty.Register(
            NameOf(HighlightTexts), GetType(IEnumerable(Of String)), GetType(HighlightingTextBlock),
            New PropertyMetadata(AddressOf Evt_HighlightTexts_DependencyPropertyChanged))

    ''' <summary>
    ''' A value of 0 or less puts no limit on the number of runs.
    ''' </summary>
    Public Shared ReadOnly MaxInlinesProperty As DependencyProperty =
        DependencyProperty.Register(
            NameOf(MaxInlines), GetType(Integer), GetType(HighlightingTextBlock),
            New PropertyMetadata(0, AddressOf Evt_MaxInlines_DependencyPropertyChanged))

    Public Shared ReadOnly TextProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(Text), GetType(String), GetType(HighlightingTextBlock),
        New PropertyMetadata(AddressOf Evt_Text_DependencyPropertyChanged))


    Public Property HighlightBrush As Media.Brush
        Get
            Return DirectCast(GetValue(HighlightBrushProperty), Media.Brush)
        End Get
        Set(ByVal value As Media.Brush)
            SetValue(HighlightBrushProperty, value)
        End Set
    End Property

    Public Property HighlightFontWeight As FontWeight
        Get
            Return DirectCast(GetValue(HighlightFontWeightProperty), FontWeight)
        End Get
        Set(ByVal value As FontWeight)
            SetValue(HighlightFontWeightProperty, value)
        End Set
    End Property

    Public Property HighlightingEnabled As Boolean
        Get
            Return GetValue(HighlightingEnabledProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(HighlightingEnabledProperty, value)
        End Set
    End Property

    Public Property HighlightTexts As IEnumerable(Of String)
        Get
            Return DirectCast(GetValue(HighlightTextsProperty), IEnumerable(Of String))
        End Get
        Set(ByVal value As IEnumerable(Of String))
            SetValue(HighlightTextsProperty, value)
        End Set
    End Property

    Public Property MaxInlines As Integer
        Get
            Return GetValue(MaxInlinesProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(MaxInlinesProperty, value)
        End Set
    End Property

    Public Property Text As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Restyles only the existing highlighted runs and does not rebuild the text.
    ''' </summary>
    Private Shared Sub Evt_HighlightBrush_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, HighlightingTextBlock).UpdateHighlightBrush()
    End Sub

    Private Shared Sub Evt_HighlightFontWeight_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, HighlightingTextBlock).UpdateHighlightFontWeight()
    End Sub

    Private Shared Sub Evt_HighlightingEnabled_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, HighlightingTextBlock).ApplyHighlightings()
    End Sub

    Private Shared Sub Evt_HighlightTexts_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, HighlightingTextBlock).ApplyHighlightings()
    End Sub

    Private Shared Sub Evt_MaxInlines_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, HighlightingTextBlock).ApplyHighlightings()
    End Sub

    Private Shared Sub Evt_Text_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, HighlightingTextBlock).ApplyHighlightings()
    End Sub

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Marks each character covered by any match, then walks the text and emits one Run for each
    ''' stretch of characters with the same mark, so highlighted and plain text alternate.
    ''' </summary>
    Private Sub ApplyHighlightings()
        ' Disabled highlighting, empty text, or a missing or empty search list all fall back to
        ' plain text.
        If Not HighlightingEnabled OrElse
           String.IsNullOrEmpty(Text) OrElse
           IsNothing(HighlightTexts) OrElse
           HighlightTexts.Count = 0 Then
            TextBlock.Text = Text
            Return
        End If

        Dim textlen As Integer = Text.Length
        ' Holds one flag per character, so overlapping matches from different search strings
        ' merge. For example, with Text "abcde" and searches "bc" and "cd", the flags for b, c and
        ' d are set and later form the single run "bcd".
        Dim highlightIndices(0 To textlen - 1) As Boolean
        Dim i As Integer = 0
        Dim highlighted As Boolean = False

        For Each highlightText In HighlightTexts
            ' Escaping makes characters such as "." or "(" match literally rather than as regex
            ' syntax.
            Dim escapedHighlightText As String = Regex.Escape(highlightText)
            ' An empty search string yields zero-length matches. These set highlighted without
            ' flagging any character, so the output becomes one plain run.
            Dim matches As MatchCollection = Regex.Matches(Text, escapedHighlightText, RegexOptions.IgnoreCase)

            If matches.Count > 0 Then
                highlighted = True

                For Each matchh As Match In matches
                    i = matchh.Index
                    For highlightEndIndex As Integer = matchh.Index To matchh.Index + matchh.Length - 1
                        highlightIndices(i) = True
                        i += 1
                    Next
                Next
            End If
        Next

        ' When no search string occurs, plain text is shown and no runs are built.
        If Not highlighted Then
            TextBlock.Text = Text
            Return
        End If

        ' Clears earlier runs, including the single untagged run that a plain Text assignment
        ' leaves behind.
        TextBlock.Inlines.Clear()
        i = 0

        While i < textlen
            Dim inline As Documents.Inline
            ' Once MaxInlines - 1 runs exist, the rest of the text becomes one plain run, so there
            ' are never more than MaxInlines runs. For example, with MaxInlines 3 and "xxABxx"
            ' highlighted on "ab", the runs are "xx", "AB" and then "xx" as the remainder. With
            ' MaxInlines 1, the whole text is one plain run.
            If MaxInlines > 0 And TextBlock.Inlines.Count >= MaxInlines - 1 Then
                inline = New Documents.Run With {
                    .Text = Text.Substring(i),
                    .Foreground = TextBlock.Foreground,
                    .FontWeight = TextBlock.FontWeight,
                    .Tag = False
                }
                ' Ends the outer loop after the remainder run.
                i = textlen
            Else
                Dim sb As New System.Text.StringBuilder()
                ' Takes the mark of the current character and collects characters for as long as
                ' the mark stays the same, so each run is wholly highlighted or wholly plain.
                Dim highlighted_ As Boolean = highlightIndices(i)
                While i < textlen AndAlso highlightIndices(i) = highlighted_
                    sb.Append(Text(i))
                    i += 1
                End While

                ' The Tag records whether the run is highlighted, so UpdateHighlightBrush and
                ' UpdateHighlightFontWeight can find it later without rebuilding.
                inline = New Documents.Run With {
                    .Text = sb.ToString(),
                    .Foreground = If(highlighted_, HighlightBrush, TextBlock.Foreground),
                    .FontWeight = If(highlighted_, HighlightFontWeight, TextBlock.FontWeight),
                    .Tag = highlighted_
                }
            End If

            TextBlock.Inlines.Add(inline)
        End While

    End Sub

    Private Sub UpdateHighlightBrush()
        For Each inline In TextBlock.Inlines
            ' Runs created by a plain Text assignment have no Tag, so a null check comes before
            ' the Boolean test.
            If Not IsNothing(inline.Tag) AndAlso CBool(inline.Tag) Then
                inline.Foreground = HighlightBrush
            End If
        Next
    End Sub

    ''' <summary>
    ''' Like UpdateHighlightBrush, this changes only the runs tagged as highlighted and leaves plain
    ''' runs with the TextBlock's own weight.
    ''' </summary>
    Private Sub UpdateHighlightFontWeight()
        For Each inline In TextBlock.Inlines
            If Not IsNothing(inline.Tag) AndAlso CBool(inline.Tag) Then
                inline.FontWeight = HighlightFontWeight
            End If
        Next
    End Sub

End Class
End Namespace
