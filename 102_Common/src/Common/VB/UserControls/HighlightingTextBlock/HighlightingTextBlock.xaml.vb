' Shows a string in an inner TextBlock and colours and weights every case-insensitive occurrence
' of any of the HighlightTexts. Each dependency property has a change callback: Text,
' HighlightTexts, HighlightingEnabled and MaxInlines rebuild the whole content through
' ApplyHighlightings, while HighlightBrush and HighlightFontWeight only restyle the runs already
' built. ApplyHighlightings marks each character in a Boolean array, then cuts the text into runs
' of equal marking and tags each run with its flag. The two update methods rely on that Tag to
' find the highlighted runs again.
Imports System
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Media.TextFormatting

Namespace Common.VB.UserControls.HighlightingTextBlock

    Partial Public Class HighlightingTextBlock
        Inherits UserControl

#Region "Properties"

        'HighlightBrush
        Public Shared ReadOnly HighlightBrushProperty As DependencyProperty =
            DependencyProperty.Register("HighlightBrush", GetType(Brush), GetType(HighlightingTextBlock),
                                        New PropertyMetadata(Nothing, AddressOf Evt_HighlightBrush_DependencyPropertyChanged))

        'HighlightFontWeight
        Public Shared ReadOnly HighlightFontWeightProperty As DependencyProperty =
            DependencyProperty.Register("HighlightFontWeight", GetType(FontWeight), GetType(HighlightingTextBlock),
                                        New PropertyMetadata(FontWeights.Normal, AddressOf Evt_HighlightFontWeight_DependencyPropertyChanged))

        'HighlightingEnabled
        Public Shared ReadOnly HighlightingEnabledProperty As DependencyProperty =
            DependencyProperty.Register("HighlightingEnabled", GetType(Boolean), GetType(HighlightingTextBlock),
                                        New PropertyMetadata(True, AddressOf Evt_HighlightingEnabled_DependencyPropertyChanged))
        'HighlightTexts
        Public Shared ReadOnly HighlightTextsProperty As DependencyProperty =
            DependencyProperty.Register("HighlightTexts", GetType(IEnumerable(Of String)), GetType(HighlightingTextBlock),
                                        New PropertyMetadata(AddressOf Evt_HighlightTexts_DependencyPropertyChanged))
        'MaxInlines
        Public Shared ReadOnly MaxInlinesProperty As DependencyProperty =
            DependencyProperty.Register("MaxInlines", GetType(Integer), GetType(HighlightingTextBlock),
                                        New PropertyMetadata(0, AddressOf Evt_MaxInlines_DependencyPropertyChanged))

        'Text
        Public Shared ReadOnly TextProperty As DependencyProperty =
            DependencyProperty.Register("Text", GetType(String), GetType(HighlightingTextBlock),
                                        New PropertyMetadata(AddressOf Evt_Text_DependencyPropertyChanged))

#End Region 'Properties
#Region "Eigenschaften"

        ''' <summary>
        ''' Getters return the untyped GetValue result and rely on implicit conversion to the
        ''' property type.
        ''' </summary>
        Public Property HighlightBrush As Brush
            Get
                Return GetValue(HighlightBrushProperty)
            End Get
            Set(value As Brush)
                SetValue(HighlightBrushProperty, value)
            End Set
        End Property

        Public Property HighlightFontWeight As FontWeight
            Get
                Return GetValue(HighlightFontWeightProperty)
            End Get
            Set(value As FontWeight)
                SetValue(HighlightFontWeightProperty, value)
            End Set
        End Property

        Public Property HighlightingEnabled As Boolean
            Get
                Return GetValue(HighlightingEnabledProperty)
            End Get
            Set(value As Boolean)
                SetValue(HighlightingEnabledProperty, value)
            End Set
        End Property

        Public Property HighlightTexts As IEnumerable(Of String)
            Get
                Return GetValue(HighlightTextsProperty)
            End Get
            Set(value As IEnumerable(Of String))
                SetValue(HighlightTextsProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Zero, the default, or any negative value means no limit on the number of runs.
        ''' </summary>
        Public Property MaxInlines As Integer
            Get
                Return GetValue(MaxInlinesProperty)
            End Get
            Set(value As Integer)
                SetValue(MaxInlinesProperty, value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return GetValue(TextProperty)
            End Get
            Set(value As String)
                SetValue(TextProperty, value)
            End Set
        End Property

#End Region 'Eigenschaften
#Region "Evt_DependencyPropertyChanged"

        ''' <summary>
        ''' A brush change needs no rebuild, because highlighted runs can be found again through
        ''' their Tag and restyled in place.
        ''' </summary>
        Private Shared Sub Evt_HighlightBrush_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim myUserControl As HighlightingTextBlock = d
            myUserControl.UpdateHighlightBrush()
        End Sub

        Private Shared Sub Evt_HighlightFontWeight_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim myUserControl As HighlightingTextBlock = d
            myUserControl.UpdateHighlightFontWeight()
        End Sub

        ''' <summary>
        ''' Turning highlighting on or off rebuilds the content, switching between plain text and
        ''' tagged runs.
        ''' </summary>
        Private Shared Sub Evt_HighlightingEnabled_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim myUserControl As HighlightingTextBlock = d
            myUserControl.ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_HighlightTexts_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim myUserControl As HighlightingTextBlock = d
            myUserControl.ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_MaxInlines_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim myUserControl As HighlightingTextBlock = d
            myUserControl.ApplyHighlightings()
        End Sub

        Private Shared Sub Evt_Text_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim myUserControl As HighlightingTextBlock = d
            myUserControl.ApplyHighlightings()
        End Sub

#End Region 'Evt_DependencyPropertyChanged
#Region "Konst/Dest"

        Public Sub New()
            InitializeComponent()
        End Sub

#End Region 'Konst/Dest
#Region "Funktionen/Subs"

        ''' <summary>
        ''' Rebuilds the inner TextBlock from scratch; every condition below falls back to plain
        ''' text so no stale runs from an earlier call survive.
        ''' </summary>
        Private Sub ApplyHighlightings()

            ' Wird Hervorhebung nicht genutzt, wird der eventuell bereits vorhandene Inhalt gelöscht
            ' und auf einen einfachen Textblock mit Textinhalt gewechselt!
            If Not _
                    HighlightingEnabled OrElse  ' Enable perhaps not set
                    String.IsNullOrEmpty(Text) OrElse  ' No text or text text empty
                    IsNothing(HighlightTexts) OrElse  ' No criteria set
                    HighlightTexts.Count = 0 Then  ' No criteria set

                ' Assigning Text replaces the inlines with a single run whose Tag is Nothing,
                ' which the update methods below skip.
                TextBlock.Text = Text ' Set text for Textblock
                Exit Sub ' Stop
            End If

            ' Create a list which represents the chracters, which will be highlighted or not
            Dim intInlineLength As Integer = Text.Length
            ' One flag per character, all False at first; Text is non-empty here, so the upper
            ' bound is at least zero.
            Dim dataSource(intInlineLength - 1) As Boolean
            Dim intInlineIndex As Integer = 0
            Dim isHighlighted As Boolean = False

            ' Terms are OR-ed into the same array, so overlapping or touching matches merge; in
            ' "abcd" the terms "ab" and "bc" mark positions 0 to 2 and later form one highlighted
            ' run "abc".
            For Each hT As String In HighlightTexts

                ' Match all with regular expression ignoring case
                Dim strHighlightText As String = System.Text.RegularExpressions.Regex.Escape(hT)
                ' Escaping makes each term match literally, so "a.b" does not match "axb", and
                ' IgnoreCase lets "welt" match "Welt".
                Dim hM As MatchCollection = Regex.Matches(Text, strHighlightText, RegexOptions.IgnoreCase)

                ' If there is a match, we have to highlight
                ' So first of all: Set the highlight indicator
                ' and then fill the data source
                If hM.Count > 0 Then

                    ' Set on any match, including zero-length matches of an empty term, which mark
                    ' no characters; the text then comes out as unhighlighted runs.
                    isHighlighted = True
                    For Each m As Match In hM

                        Dim begin As Integer = m.Index
                        ' iEnd is inclusive: a match at index 4 with length 3 marks positions 4, 5
                        ' and 6.
                        Dim iEnd As Integer = m.Index + m.Length - 1 ' Last character

                        ' Include all charaster between the current highlightings 
                        For intInlineIndex = begin To iEnd
                            dataSource(intInlineIndex) = True
                        Next

                    Next

                End If

            Next

            ' No match, so no highlighting
            If Not isHighlighted Then

                ' Set text for Textblock
                TextBlock.Text = Text
                Exit Sub

            End If

            ' Each pass of the loop appends one run covering the longest stretch of equally marked
            ' characters; "Hallo Welt" with the term "welt" gives the plain run "Hallo " and the
            ' highlighted run "Welt".
            TextBlock.Inlines.Clear()
            intInlineIndex = 0
            While intInlineIndex < intInlineLength

                Dim newInline As Inline

                ' Umstellung auf run with Textblock Elements, damit die Performance beherrschbar bleibt
                ' Die Programnmieraufwand ist im Vergleich erträglich!
                If MaxInlines > 0 And TextBlock.Inlines.Count >= (MaxInlines - 1) Then

                    ' Once MaxInlines - 1 runs exist, the rest of the text goes into one final
                    ' plain run, so there are at most MaxInlines runs and later matches lose their
                    ' highlight; MaxInlines 1 gives a single plain run.
                    newInline = New Run With {
                    .Text = Text.Substring(intInlineIndex),
                    .Foreground = TextBlock.Foreground,
                    .FontWeight = TextBlock.FontWeight,
                    .Tag = False
                }
                    ' Jumping to the end stops the outer loop after this last run.
                    intInlineIndex = intInlineLength
                Else

                    ' Check whether the current string shall be highlighted or not 
                    ' and create a new inline
                    Dim currentInline As New StringBuilder
                    ' The flag of the first unconsumed character decides whether this run is
                    ' highlighted; the inner loop then takes characters until the flag changes.
                    Dim newInlineHighlighed As Boolean = dataSource(intInlineIndex)

                    ' Check each element ...
                    While intInlineIndex < intInlineLength AndAlso dataSource(intInlineIndex) = newInlineHighlighed

                        currentInline.Append(Text(intInlineIndex))
                        intInlineIndex += 1

                    End While

                    ' New run 
                    newInline = New Run With {
                    .Text = currentInline.ToString,
                    .Foreground = If(newInlineHighlighed, HighlightBrush, TextBlock.Foreground),
                    .FontWeight = If(newInlineHighlighed, HighlightFontWeight, TextBlock.FontWeight),
                    .Tag = newInlineHighlighed
                }

                End If

                TextBlock.Inlines.Add(newInline)

            End While

        End Sub

        ''' <summary>
        ''' Only runs built with Tag True are restyled; the capped tail run has Tag False and
        ''' plain-text runs have no Tag, so they keep the normal foreground.
        ''' </summary>
        Private Sub UpdateHighlightBrush()

            ' Update Foreground - if set at the highlighted inline
            For Each inline As Inline In TextBlock.Inlines

                ' The Nothing check keeps CBool away from runs without a Tag.
                If Not IsNothing(inline.Tag) AndAlso CBool(inline.Tag) Then

                    inline.Foreground = HighlightBrush

                End If
            Next

        End Sub

        ''' <summary>
        ''' Same Tag rule as UpdateHighlightBrush, applied to the font weight.
        ''' </summary>
        Private Sub UpdateHighlightFontWeight()

            ' Update FontWeight - if set at the highlighted inline
            For Each inline As Inline In TextBlock.Inlines

                If Not IsNothing(inline.Tag) AndAlso CBool(inline.Tag) Then
                    inline.FontWeight = HighlightFontWeight
                End If
            Next

        End Sub
#End Region 'Funktionen/Subs
    End Class
End Namespace
