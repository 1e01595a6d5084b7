Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media


Namespace Common.VB.UserControls.HighlightingTextBlock

''' <summary>
''' Defines a <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock"/> whose texts are highlighted using a specified brush.
''' </summary>
Partial Public Class HighlightingTextBlock

    ''' <summary>
    ''' Inidicates the brush used to highlight the matching texts.
    ''' </summary>
    Public Shared ReadOnly HighlightBrushProperty As DependencyProperty = DependencyProperty.Register(
        "HighlightBrush",
        GetType(Brush),
        GetType(HighlightingTextBlock),
        New PropertyMetadata(Nothing, AddressOf HighlightingTextBlock.Evt_HighlightBrush_DependencyPropertyChanged)
    )


    ''' <summary>
    ''' Inidicates the FontWeight used to highlight the matching texts.
    ''' </summary>
    Public Shared ReadOnly HighlightFontWeightProperty As DependencyProperty = DependencyProperty.Register(
        "HighlightFontWeight",
        GetType(FontWeight),
        GetType(HighlightingTextBlock),
        New PropertyMetadata(FontWeights.Normal, AddressOf HighlightingTextBlock.Evt_HighlightFontWeight_DependencyPropertyChanged)
    )
    ''' <summary>
    ''' Indicates if highlighting is enabled.
    ''' </summary>
    Public Shared ReadOnly HighlightingEnabledProperty As DependencyProperty = DependencyProperty.Register(
        "HighlightingEnabled",
        GetType(Boolean),
        GetType(HighlightingTextBlock),
        New PropertyMetadata(True, AddressOf HighlightingTextBlock.Evt_HighlightingEnabled_DependencyPropertyChanged)
    )

    ''' <summary>
    ''' Indicates the collection of texts to be highlighted.
    ''' </summary>
    Public Shared ReadOnly HighlightTextsProperty As DependencyProperty = DependencyProperty.Register(
        "HighlightTexts",
        GetType(IEnumerable(Of String)),
        GetType(HighlightingTextBlock),
        New PropertyMetadata(AddressOf HighlightingTextBlock.Evt_HighlightTexts_DependencyPropertyChanged)
    )

    ''' <summary>
    ''' Indicates the max number of inlines to be generated for efficiency.
    ''' </summary>
    Public Shared ReadOnly MaxInlinesProperty As DependencyProperty = DependencyProperty.Register(
        "MaxInlines",
        GetType(Integer),
        GetType(HighlightingTextBlock),
        New PropertyMetadata(0, AddressOf HighlightingTextBlock.Evt_MaxInlines_DependencyPropertyChanged)
    )

    ''' <summary>
    ''' Indicates the text to be displayed in this <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock"/>.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register(
        "Text",
        GetType(String),
        GetType(HighlightingTextBlock),
        New PropertyMetadata(AddressOf HighlightingTextBlock.Evt_Text_DependencyPropertyChanged)
    )



    ''' <summary>
    ''' Inidicates the brush used to highlight the matching texts.
    ''' </summary>
    Public Property HighlightBrush As Brush
        Get
            Return GetValue(HighlightingTextBlock.HighlightBrushProperty)
        End Get
        Set(ByVal value As Brush)
            SetValue(HighlightingTextBlock.HighlightBrushProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Inidicates the FontWeight used to highlight the matching texts.
    ''' </summary>
    Public Property HighlightFontWeight As FontWeight
        Get
            Return GetValue(HighlightingTextBlock.HighlightFontWeightProperty)
        End Get
        Set(value As FontWeight)
            SetValue(HighlightingTextBlock.HighlightFontWeightProperty, value)
        End Set
    End Property


    ''' <summary>
    ''' Indicates if highlighting is enabled.
    ''' </summary>
    Public Property HighlightingEnabled As Boolean
        Get
            Return GetValue(HighlightingTextBlock.HighlightingEnabledProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(HighlightingTextBlock.HighlightingEnabledProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Indicates the collection of texts to be highlighted.
    ''' </summary>
    Public Property HighlightTexts As IEnumerable(Of String)
        Get
            Return GetValue(HighlightingTextBlock.HighlightTextsProperty)
        End Get
        Set(ByVal value As IEnumerable(Of String))
            SetValue(HighlightingTextBlock.HighlightTextsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Indicates the max number of inlines to be generated for efficiency.
    ''' </summary>
    Public Property MaxInlines As Integer
        Get
            ' Zero, the default, or a negative value means no limit on the number of runs.
            Return GetValue(HighlightingTextBlock.MaxInlinesProperty)
        End Get
        Set(ByVal value As Integer)
            SetValue(HighlightingTextBlock.MaxInlinesProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Indicates the text to be displayed in this <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock"/>.
    ''' </summary>
    Public Property Text As String
        Get
            Return CType(GetValue(HighlightingTextBlock.TextProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(HighlightingTextBlock.TextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Called when <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock.HighlightBrush"/> property has been changed.
    ''' </summary>
    Private Shared Sub Evt_HighlightBrush_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim textBlockControl = CType(d, HighlightingTextBlock)

        ' Only recolours the existing highlighted runs, because a brush change does not affect
        ' which text matches.
        textBlockControl.UpdateHighlightBrush()
    End Sub

    ''' <summary>
    ''' Called when <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock.HighlightFontWeight"/> property has been changed.
    ''' </summary>
    Private Shared Sub Evt_HighlightFontWeight_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim textBlockControl = CType(d, HighlightingTextBlock)

        ' Only updates the existing highlighted runs, without searching the text again.
        textBlockControl.UpdateHighlightFontWeight()
    End Sub

    ''' <summary>
    ''' Called when <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock.HighlightingEnabled"/> property has been changed.
    ''' </summary>
    Private Shared Sub Evt_HighlightingEnabled_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim textBlockControl = CType(d, HighlightingTextBlock)

        ' Needs a full rebuild, because separate runs exist only while highlighting is on.
        textBlockControl.ApplyHighlightings()
    End Sub

    ''' <summary>
    ''' Called when <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock.HighlightTexts"/> property has been changed.
    ''' </summary>
    Private Shared Sub Evt_HighlightTexts_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim textBlockControl = CType(d, HighlightingTextBlock)

        ' Fires only when a new collection is assigned. Adding to or removing from the same
        ' collection does not rebuild the runs.
        textBlockControl.ApplyHighlightings()
    End Sub

    ''' <summary>
    ''' Called when <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock.MaxInlines"/> property has been changed.
    ''' </summary>
    Private Shared Sub Evt_MaxInlines_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim textBlockControl = CType(d, HighlightingTextBlock)

        textBlockControl.ApplyHighlightings()
    End Sub

    ''' <summary>
    ''' Called when <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock.Text"/> property has been changed.
    ''' </summary>
    Private Shared Sub Evt_Text_DependencyPropertyChanged(ByVal d As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim textBlockControl = CType(d, HighlightingTextBlock)

        textBlockControl.ApplyHighlightings()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock"/>.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub


    ''' <summary>
    ''' Applies highlightings to this <see cref="Common.VB.UserControls.HighlightingTextBlock.HighlightingTextBlock"/>.
    ''' </summary>
    Private Sub ApplyHighlightings()
        ' Falls back to plain text when highlighting is off, the text is null or empty, or there
        ' are no terms. Setting Text replaces any runs built earlier.
        If Not Me.HighlightingEnabled OrElse String.IsNullOrEmpty(Me.Text) OrElse IsNothing(Me.HighlightTexts) OrElse Me.HighlightTexts.Count = 0 Then
            Me.TextBlock.Text = Me.Text
        Else
            'Calculate Highlighting
            Dim textLength = Me.Text.Length
            ' Holds one flag per character. Overlapping matches from several terms merge, e.g.
            ' "Dach" and "ach" in "Dachrinne" mark indexes 0 to 3 once.
            Dim highlightedIdxs = New Boolean(textLength - 1) {}
            Dim currentRetHighlightedIdx As Integer = 0

            Dim isHighlightingApplied = False

            For Each highlightText In HighlightTexts
                ' Escaping makes each term match literally, e.g. "3.5" does not match "305". A
                ' null term throws ArgumentNullException here.
                Dim escapedHighlightText = Regex.Escape(highlightText)

                ' An empty term gives zero-length matches. These mark no character but still set
                ' isHighlightingApplied, so the text is rebuilt as one plain run.
                Dim matchesList = Regex.Matches(Me.Text, escapedHighlightText, RegexOptions.IgnoreCase)

                If matchesList.Count > 0 Then
                    isHighlightingApplied = True

                    For Each match As Match In matchesList
                        For currentRetHighlightedIdx = match.Index To match.Index + match.Length - 1
                            highlightedIdxs(currentRetHighlightedIdx) = True
                        Next
                    Next
                End If
            Next

            ' When no term occurs in the text, it is shown as plain text instead of as runs.
            If Not isHighlightingApplied Then
                Me.TextBlock.Text = Me.Text
            Else
                Me.TextBlock.Inlines.Clear()

                ' Reset because the match loop above reused this variable as its index.
                currentRetHighlightedIdx = 0
                While currentRetHighlightedIdx < textLength
                    ' Once MaxInlines - 1 runs exist, the rest of the text goes into one final
                    ' plain run, so there are never more than MaxInlines runs. With MaxInlines 3
                    ' you get two runs, then the remainder unhighlighted. With MaxInlines 1 the
                    ' whole text is one plain run.
                    If Me.MaxInlines > 0 And Me.TextBlock.Inlines.Count >= Me.MaxInlines - 1 Then
                        ' Tag False marks the run as unhighlighted, so brush and weight updates
                        ' skip it even if it contains matches.
                        Dim lastInline = New Run() With {
                            .Text = Me.Text.Substring(currentRetHighlightedIdx),
                            .Foreground = Me.TextBlock.Foreground,
                            .FontWeight = Me.TextBlock.FontWeight,
                            .Tag = False
                        }

                        ' Ends the outer loop, since this run covers the rest of the text.
                        currentRetHighlightedIdx = textLength
                        Me.TextBlock.Inlines.Add(lastInline)
                    Else
                        'generate missing inline
                        Dim stringBuilder = New StringBuilder()
                        ' Each run takes the longest stretch of characters with the same flag. For
                        ' example, "Dachrinne" with the term "rinn" gives "Dach" plain, "rinn"
                        ' highlighted and "e" plain.
                        Dim boldFlag = highlightedIdxs(currentRetHighlightedIdx)

                        While currentRetHighlightedIdx < textLength AndAlso highlightedIdxs(currentRetHighlightedIdx) = boldFlag
                            stringBuilder.Append(Me.Text(currentRetHighlightedIdx))
                            currentRetHighlightedIdx += 1
                        End While

                        ' Plain runs copy the TextBlock's current Foreground and FontWeight as
                        ' local values, so later changes to the TextBlock reach them only after a
                        ' rebuild.
                        Dim newInline = New Run() With {
                            .Text = stringBuilder.ToString(),
                            .Foreground = If(boldFlag AndAlso Me.HighlightBrush IsNot Nothing, Me.HighlightBrush, Me.TextBlock.Foreground),
                            .FontWeight = If(boldFlag, Me.HighlightFontWeight, Me.TextBlock.FontWeight),
                            .Tag = boldFlag
                        }

                        Me.TextBlock.Inlines.Add(newInline)
                    End If
                End While
            End If

        End If
    End Sub

    ''' <summary>
    ''' Updates the brush of the highlighting inlines.
    ''' </summary>
    Private Sub UpdateHighlightBrush()

        For Each inline In Me.TextBlock.Inlines
            ' Tag holds the Boolean set when the run was built. The Nothing check skips inlines
            ' whose Tag was never set.
            If Not IsNothing(inline.Tag) AndAlso inline.Tag Then
                inline.Foreground = Me.HighlightBrush
            End If

        Next
    End Sub

    Private Sub UpdateHighlightFontWeight()
        For Each inline In Me.TextBlock.Inlines
            If Not IsNothing(inline.Tag) AndAlso inline.Tag Then
                inline.FontWeight = Me.HighlightFontWeight
            End If

        Next
    End Sub

End Class

End Namespace
