' This WPF user control shows Text in an inner TextBlock and renders the case-insensitive literal
' matches of the strings in HighlightTexts as separately styled runs. Changes to Text,
' HighlightTexts, HighlightingEnabled or MaxInlines rebuild all runs through ApplyHighlightings.
' Changes to HighlightBrush or HighlightFontWeight only restyle existing runs whose Tag marks them
' as highlighted. Plain runs copy the inner TextBlock's foreground and weight at build time.
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace Common.VB.UserControls.HighlightingTextBlock
    Partial Public Class HighlightingTextBlock

#Region " Dependency Properties "

#Region " Properties "

        Public Property HighlightBrush() As Brush
            Get
                Return GetValue(HighlightBrushProperty)
            End Get
            Set(ByVal value As Brush)
                SetValue(HighlightBrushProperty, value)
            End Set
        End Property

        Public Property HighlightFontWeight() As FontWeight
            Get
                Return GetValue(HighlightFontWeightProperty)
            End Get
            Set(ByVal value As FontWeight)
                SetValue(HighlightFontWeightProperty, value)
            End Set
        End Property

        Public Property HighlightingEnabled() As Boolean
            Get
                Return GetValue(HighlightingEnabledProperty)
            End Get
            Set(ByVal value As Boolean)
                SetValue(HighlightingEnabledProperty, value)
            End Set
        End Property

        Public Property HighlightTexts() As IEnumerable(Of String)
            Get
                Return GetValue(HighlightTextsProperty)
            End Get
            Set(ByVal value As IEnumerable(Of String))
                SetValue(HighlightTextsProperty, value)
            End Set
        End Property

        Public Property MaxInlines() As Integer
            Get
                Return GetValue(MaxInlinesProperty)
            End Get
            Set(ByVal value As Integer)
                SetValue(MaxInlinesProperty, value)
            End Set
        End Property

        Public Property Text() As String
            Get
                Return GetValue(TextProperty)
            End Get
            Set(ByVal value As String)
                SetValue(TextProperty, value)
            End Set
        End Property

#End Region ' Properties "

#Region " Fields "

        ''' <summary>
        ''' Defaults are no brush, Normal weight, highlighting enabled and MaxInlines 0, which means
        ''' no cap; Text and HighlightTexts start as Nothing. Each change callback below casts the
        ''' sender to this control.
        ''' </summary>
        Public Shared ReadOnly HighlightBrushProperty As DependencyProperty = DependencyProperty.Register("HighlightBrush", GetType(Brush), GetType(HighlightingTextBlock), _
                                                                                                          New PropertyMetadata(Nothing, AddressOf Evt_HighlightBrush_DependencyPropertyChanged))

        Public Shared ReadOnly HighlightFontWeightProperty As DependencyProperty = DependencyProperty.Register("HighlightFontWeight", GetType(FontWeight), GetType(HighlightingTextBlock), _
                                                                                                               New PropertyMetadata(FontWeights.Normal, AddressOf Evt_HighlightFontWeight_DependencyPropertyChanged))

        Public Shared ReadOnly HighlightingEnabledProperty As DependencyProperty = DependencyProperty.Register("HighlightingEnabled", GetType(Boolean), GetType(HighlightingTextBlock), _
                                                                                                               New PropertyMetadata(True, AddressOf Evt_HighlightingEnabled_DependencyPropertyChanged))

        Public Shared ReadOnly HighlightTextsProperty As DependencyProperty = DependencyProperty.Register("HighlightTexts", GetType(IEnumerable(Of String)), GetType(HighlightingTextBlock), _
                                                                                                          New PropertyMetadata(AddressOf Evt_HighlightTexts_DependencyPropertyChanged))

        Public Shared ReadOnly MaxInlinesProperty As DependencyProperty = DependencyProperty.Register("MaxInlines", GetType(Integer), GetType(HighlightingTextBlock), _
                                                                                                      New PropertyMetadata(0, AddressOf Evt_MaxInlines_DependencyPropertyChanged))

        Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(HighlightingTextBlock), _
                                                                                                New PropertyMetadata(AddressOf Evt_Text_DependencyPropertyChanged))
#End Region ' Fields "

#Region " Delegates "

        Private Shared Sub Evt_HighlightBrush_DependencyPropertyChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            CType(d, HighlightingTextBlock).UpdateHighlightBrush()
        End Sub

        Private Shared Sub Evt_HighlightFontWeight_DependencyPropertyChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            CType(d, HighlightingTextBlock).UpdateHighlightFontWeight()
        End Sub

        Private Shared Sub Evt_HighlightingEnabled_DependencyPropertyChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            CType(d, HighlightingTextBlock).ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_HighlightTexts_DependencyPropertyChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            CType(d, HighlightingTextBlock).ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_MaxInlines_DependencyPropertyChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            CType(d, HighlightingTextBlock).ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_Text_DependencyPropertyChanged(ByVal d As System.Windows.DependencyObject, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            CType(d, HighlightingTextBlock).ApplyHighlightings()
        End Sub

#End Region ' Delegates "

#End Region ' Dependency Properties "

#Region " Constructors "

        Public Sub New()
            Me.InitializeComponent()
        End Sub

#End Region ' Constructors "

#Region " Methods "

        Private Sub ApplyHighlightings()
            ' The plain path assigns TextBlock.Text, which replaces any runs left from an earlier
            ' highlighted build. Count enumerates HighlightTexts, which the loop below then
            ' enumerates a second time.
            If Not HighlightingEnabled OrElse String.IsNullOrEmpty(Text) OrElse IsNothing(HighlightTexts) OrElse HighlightTexts.Count = 0 Then
                TextBlock.Text = Text

                Return
            End If

            Dim currentCharIndex As Integer
            Dim length As Integer = Text.Length

            ' Gathering highlighted chars
            Dim highlightedChars(length - 1) As Boolean
            Dim highlighted As Boolean

            ' One flag per character is kept in highlightedChars; matches of different terms may
            ' overlap and are simply combined there.
            For Each highlightText In HighlightTexts
                ' Escaping makes each term match literally, so "." or "(" are not regex syntax. A
                ' Nothing element makes Regex.Escape throw. An empty term matches zero-length at
                ' every position: highlighted becomes True, yet no character is marked and one
                ' plain run results.
                Dim highlightTextPattern = Regex.Escape(highlightText)
                Dim matches = Regex.Matches(Text, highlightTextPattern, RegexOptions.IgnoreCase)
                If matches.Count > 0 Then
                    highlighted = True

                    ' Matches of one term do not overlap, e.g. "aa" in "aaa" marks only the first
                    ' two characters.
                    For Each match As Match In matches
                        For currentCharIndex = match.Index To match.Index + match.Length - 1
                            highlightedChars(currentCharIndex) = True
                        Next
                    Next
                End If
            Next

            ' No term occurred anywhere, so the text is shown plainly without runs.
            If Not highlighted Then
                TextBlock.Text = Text

                Return
            End If

            ' Creating highlightings
            TextBlock.Inlines.Clear()
            currentCharIndex = 0
            ' Consecutive characters with the same flag become one run, e.g. Text "abcab" with
            ' term "b" gives the runs "a", "b", "ca", "b".
            While currentCharIndex < length
                Dim inline As Inline
                ' Once MaxInlines - 1 runs exist, the remaining text goes into one final
                ' unhighlighted run, so the count never exceeds MaxInlines. With MaxInlines 3, the
                ' example above becomes "a", "b", "cab"; with 1, the whole text is a single plain
                ' run.
                If (MaxInlines > 0 And TextBlock.Inlines.Count >= MaxInlines - 1) Then
                    inline = New Run With {.Text = Text.Substring(currentCharIndex), .Foreground = TextBlock.Foreground, .FontWeight = TextBlock.FontWeight, .Tag = False}
                    currentCharIndex = length
                Else
                    Dim inlineChars As New StringBuilder
                    Dim inlineHighlighted = highlightedChars(currentCharIndex)
                    While currentCharIndex < length AndAlso highlightedChars(currentCharIndex) = inlineHighlighted
                        inlineChars.Append(Text.Chars(currentCharIndex))
                        currentCharIndex += 1
                    End While
                    ' Tag records whether the run is highlighted; both Update methods rely on it
                    ' to pick the runs to restyle.
                    inline = New Run With {.Text = inlineChars.ToString(), .Foreground = If(inlineHighlighted, HighlightBrush, TextBlock.Foreground), .FontWeight = If(inlineHighlighted, HighlightFontWeight, TextBlock.FontWeight), .Tag = inlineHighlighted}
                End If
                TextBlock.Inlines.Add(inline)
            End While
        End Sub

        Private Sub UpdateHighlightBrush()
            For Each inline In TextBlock.Inlines
                ' Only runs tagged True get the new brush, and nothing is rebuilt. The run created
                ' by setting TextBlock.Text carries no Tag and is skipped.
                If Not IsNothing(inline.Tag) AndAlso CBool(inline.Tag) Then
                    inline.Foreground = HighlightBrush
                End If
            Next
        End Sub

        Private Sub UpdateHighlightFontWeight()
            For Each inline In TextBlock.Inlines
                ' The same Tag filter as in UpdateHighlightBrush is applied here to the font
                ' weight.
                If Not IsNothing(inline.Tag) AndAlso CBool(inline.Tag) Then
                    inline.FontWeight = HighlightFontWeight
                End If
            Next
        End Sub

#End Region ' Methods "

    End Class
End Namespace
