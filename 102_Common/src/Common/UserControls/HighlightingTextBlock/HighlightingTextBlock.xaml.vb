' UserControl that shows Text in an inner TextBlock and highlights every case-insensitive
' occurrence of each space-separated word in HighlightText. Changes to Text, HighlightText,
' HighlightingEnabled or MaxInlines rebuild the inner Runs through ApplyHighlightings. Changes to
' HighlightBrush or HighlightFontWeight only restyle existing Runs through UpdateHighlightBrush
' and UpdateHighlightFontWeight. Each built Run carries its highlight flag in Tag, which tells the
' restyle methods which Runs to touch. MaxInlines caps the number of Runs by putting the remaining
' text into one unhighlighted Run.
Imports System.Windows
Imports System.Text
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace Common.UserControls.HighlightingTextBlock
    Public Class HighlightingTextBlock
        Inherits Controls.UserControl


#Region " HighlightBrush Dependency Property "

    ''' <summary>
    ''' Defaults to Nothing. Highlighted Runs take the brush that is current when they are built,
    ''' and later changes reach them through UpdateHighlightBrush.
    ''' </summary>
    Public Shared ReadOnly HighlightBrushProperty As DependencyProperty = _
        DependencyProperty.Register(name:="HighlightBrush", _
                                    propertyType:=GetType(Brush), _
                                    ownerType:=GetType(Common.UserControls.HighlightingTextBlock.HighlightingTextBlock), _
                                    typeMetadata:=New PropertyMetadata(defaultValue:=Nothing, _
                                                                       propertyChangedCallback:=AddressOf Evt_HighlightBrush_DependencyPropertyChanged))

    Public Property HighlightBrush As Brush
        Get
            Return GetValue(HighlightBrushProperty)
        End Get
        Set(value As Brush)
            SetValue(HighlightBrushProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' A brush change does not rebuild the Runs; it only restyles the highlighted ones.
    ''' </summary>
    Private Shared Sub Evt_HighlightBrush_DependencyPropertyChanged(d As DependencyObject, _
                                                                    e As DependencyPropertyChangedEventArgs)
        Dim oThis As Common.UserControls.HighlightingTextBlock.HighlightingTextBlock = d
        oThis.UpdateHighlightBrush()
    End Sub

#End Region ' HighlightBrush Dependency Property

#Region " HighlightFontWeight Dependency Property "

    ''' <summary>
    ''' Defaults to Normal, so highlighted text keeps its normal weight and differs only in brush
    ''' until this is set.
    ''' </summary>
    Public Shared ReadOnly HighlightFontWeightProperty As DependencyProperty = _
        DependencyProperty.Register(name:="HighlightFontWeight", _
                                    propertyType:=GetType(FontWeight), _
                                    ownerType:=GetType(Common.UserControls.HighlightingTextBlock.HighlightingTextBlock), _
                                    typeMetadata:=New PropertyMetadata(defaultValue:=FontWeights.Normal, _
                                                                       propertyChangedCallback:=AddressOf Evt_HighlightFontWeight_DependencyPropertyChanged))

    Public Property HighlightFontWeight As FontWeight
        Get
            Return GetValue(HighlightFontWeightProperty)
        End Get
        Set(value As FontWeight)
            SetValue(HighlightFontWeightProperty, value)
        End Set
    End Property

    Private Shared Sub Evt_HighlightFontWeight_DependencyPropertyChanged(d As DependencyObject, _
                                                                         e As DependencyPropertyChangedEventArgs)
        Dim oThis As Common.UserControls.HighlightingTextBlock.HighlightingTextBlock = d
        oThis.UpdateHighlightFontWeight()
    End Sub

#End Region ' HighlightFontWeight Dependency Property

#Region " HighlightingEnabled Dependency Property "

    ''' <summary>
    ''' Defaults to True. Setting it to False rebuilds the control as one plain text.
    ''' </summary>
    Public Shared ReadOnly HighlightingEnabledProperty As DependencyProperty = _
        DependencyProperty.Register(name:="HighlightingEnabled", _
                                    propertyType:=GetType(Boolean), _
                                    ownerType:=GetType(Common.UserControls.HighlightingTextBlock.HighlightingTextBlock), _
                                    typeMetadata:=New PropertyMetadata(defaultValue:=True, _
                                                                       propertyChangedCallback:=AddressOf Evt_HighlightingEnabled_DependencyPropertyChanged))

    Public Property HighlightingEnabled As Boolean
        Get
            Return GetValue(HighlightingEnabledProperty)
        End Get
        Set(value As Boolean)
            SetValue(HighlightingEnabledProperty, value)
        End Set
    End Property

    Private Shared Sub Evt_HighlightingEnabled_DependencyPropertyChanged(d As DependencyObject, _
                                                                         e As DependencyPropertyChangedEventArgs)
        Dim oThis As Common.UserControls.HighlightingTextBlock.HighlightingTextBlock = d
        oThis.ApplyHighlightings()
    End Sub

#End Region ' HighlightingEnabled Dependency Property 

#Region " HighlightText Dependency Property "

    ''' <summary>
    ''' No default is given, so it starts as Nothing, which ApplyHighlightings treats as nothing to
    ''' highlight.
    ''' </summary>
    Public Shared ReadOnly HighlightTextProperty As DependencyProperty = _
        DependencyProperty.Register(name:="HighlightText", _
                                    propertyType:=GetType(String), _
                                    ownerType:=GetType(Common.UserControls.HighlightingTextBlock.HighlightingTextBlock), _
                                    typeMetadata:=New PropertyMetadata(propertyChangedCallback:=AddressOf Evt_HighlightText_DependencyPropertyChanged))

    Public Property HighlightText As String
        Get
            Return GetValue(HighlightTextProperty)
        End Get
        Set(value As String)
            SetValue(HighlightTextProperty, value)
        End Set
    End Property

    Private Shared Sub Evt_HighlightText_DependencyPropertyChanged(d As DependencyObject, _
                                                                   e As DependencyPropertyChangedEventArgs)
        Dim oThis As Common.UserControls.HighlightingTextBlock.HighlightingTextBlock = d
        oThis.ApplyHighlightings()
    End Sub

#End Region ' HighlightText Dependency Property

#Region " MaxInlines Dependency Property "

    ''' <summary>
    ''' 0, the default, and any negative value mean no cap; a positive value limits how many Runs
    ''' ApplyHighlightings creates.
    ''' </summary>
    Public Shared ReadOnly MaxInlinesProperty As DependencyProperty = _
        DependencyProperty.Register(name:="MaxInlines", _
                                    propertyType:=GetType(Integer), _
                                    ownerType:=GetType(Common.UserControls.HighlightingTextBlock.HighlightingTextBlock), _
                                    typeMetadata:=New PropertyMetadata(defaultValue:=0, _
                                                                       propertyChangedCallback:=AddressOf Evt_MaxInlines_DependencyPropertyChanged))

    Public Property MaxInlines As Integer
        Get
            Return GetValue(MaxInlinesProperty)
        End Get
        Set(value As Integer)
            SetValue(MaxInlinesProperty, value)
        End Set
    End Property

    Private Shared Sub Evt_MaxInlines_DependencyPropertyChanged(d As DependencyObject, _
                                                            e As DependencyPropertyChangedEventArgs)
        Dim oThis As Common.UserControls.HighlightingTextBlock.HighlightingTextBlock = d
        oThis.ApplyHighlightings()
    End Sub

#End Region ' MaxInlines Dependency Property                                             

#Region " Text Dependency Property "

    ''' <summary>
    ''' Starts as Nothing, which ApplyHighlightings shows as plain, empty text.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = _
        DependencyProperty.Register(name:="Text", _
                                    propertyType:=GetType(String), _
                                    ownerType:=GetType(Common.UserControls.HighlightingTextBlock.HighlightingTextBlock), _
                                    typeMetadata:=New PropertyMetadata(propertyChangedCallback:=AddressOf Evt_Text_DependencyPropertyChanged))

    Public Property Text As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Private Shared Sub Evt_Text_DependencyPropertyChanged(d As DependencyObject, _
                                                          e As DependencyPropertyChangedEventArgs)
        Dim oThis As Common.UserControls.HighlightingTextBlock.HighlightingTextBlock = d
        oThis.ApplyHighlightings()
    End Sub

#End Region ' Text Dependency Property                                             

#Region " CTor "

        ''' <summary>
        ''' InitializeComponent builds the inner TextBlock from the markup, and every callback that
        ''' touches Me.TextBlock depends on it.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

#End Region ' CTor

#Region " Private Methods "

        ''' <summary>
        ''' Parse the text for the highlight words, set the needed flag and apply the attribtues to the inline-run elements
        ''' </summary>
        Private Sub ApplyHighlightings()
            ' Highlighting needs Enabled, a non-empty Text and a HighlightText with at least one
            ' non-whitespace character; otherwise the Else branch shows plain text.
            If (
                Me.HighlightingEnabled AndAlso _
                Not (String.IsNullOrEmpty(Me.Text) OrElse _
                     (Not String.IsNullOrEmpty(Me.HighlightText) AndAlso String.Equals(Me.HighlightText.Trim, "")) OrElse _
                     String.IsNullOrEmpty(Me.HighlightText) _
                    ) _
                ) Then
                '===================================================================================================================================================================================
                Dim nLastIndex As Integer = Me.Text.Length

                '---------------------------------------------------------
                ' Create an array that holds the info of "to highlight" or "not to highlight" for every character
                Dim aryToHighlight(nLastIndex - 1) As Boolean


                '---------------------------------------------------------
                ' Get the words to highlight
                ' Set the corresponding entries in the array to "true"
                Dim strToHighlight As String() = Me.HighlightText.Split(New Char() {" "c})
                ' Splitting only on the space character makes consecutive or outer spaces produce
                ' empty items, which are trimmed and dropped below. Example: " ab  cd " becomes
                ' "ab" and "cd".
                Dim oListOfStrings = strToHighlight.ToList

                oListOfStrings = oListOfStrings.Select(Function(strSearchTerm) strSearchTerm.Trim()).ToList
                oListOfStrings = oListOfStrings.Where(Function(strSearchTerm) Not String.IsNullOrEmpty(strSearchTerm)).ToList


                ' Find the search terms
                Dim nIndex As Integer = 0
                Dim bAnyFind As Boolean = False

                For Each strSearchTerm As String In oListOfStrings
                    ' Escaping makes each term match literally, so "a.b" matches only "a.b" and
                    ' not "axb".
                    Dim strSearchTermRegularExpression As String = RegularExpressions.Regex.Escape(strSearchTerm)
                    Dim oMatches As RegularExpressions.MatchCollection = RegularExpressions.Regex.Matches(Me.Text,
                                                                                                       strSearchTermRegularExpression,
                                                                                                       RegularExpressions.RegexOptions.IgnoreCase)
                    ' All terms set flags in the same array, so overlapping matches merge.
                    ' Example: Text "Hello" with terms "hel" and "llo" flags all five characters,
                    ' which then form one highlighted Run.
                    If oMatches.Count > 0 Then
                        bAnyFind = True
                        For Each oRegMatch As RegularExpressions.Match In oMatches
                            For nIndex = oRegMatch.Index To oRegMatch.Index + oRegMatch.Length - 1
                                aryToHighlight(nIndex) = True
                            Next
                        Next
                    End If
                Next

                '---------------------------------------------------------
                ' there is nothing to mark !
                If Not bAnyFind Then
                    ' Assigning TextBlock.Text replaces any Runs left from an earlier highlight
                    ' pass.
                    Me.TextBlock.Text = Me.Text
                    Exit Sub
                End If

                '---------------------------------------------------------
                ' Set now the Inline elements with their specific "bold" state
                Me.TextBlock.Inlines.Clear()

                '=======================================================
                nIndex = 0
                ' Each pass adds one Run covering the longest stretch of characters with the same
                ' flag. Example: Text "abcabc" and HighlightText "b" give flags F T F F T F, so
                ' the Runs are "a", "b", "ca", "b" and "c".
                Do While (nIndex < nLastIndex)
                    Dim runText As Run
                    ' Once the count reaches MaxInlines - 1, the rest of the text goes into one
                    ' last plain Run. With MaxInlines 3 the example above becomes "a", "b",
                    ' "cabc"; with MaxInlines 1 the whole text is a single plain Run.
                    If (Me.MaxInlines > 0& And Me.TextBlock.Inlines.Count() >= Me.MaxInlines - 1) Then
                        ' Max number of Inlines reached. Do not add more inlines.
                        runText = New Run With {.Text = Me.Text.Substring(nIndex),
                                                        .Foreground = Brushes.Black,
                                                        .FontWeight = FontWeights.Normal,
                                                        .Tag = False}
                        ' Jumping to the end makes this capped Run the final one.
                        nIndex = nLastIndex
                    Else
                        'Create inline
                        Dim oStringBuilder As New StringBuilder
                        ' The flag of the first character fixes whether this Run is highlighted;
                        ' the inner loop stops at the first character whose flag differs.
                        Dim bBoldValue As Boolean = aryToHighlight.GetValue(nIndex)
                        ' each Run shall have a specific "OK" attribute
                        Do While (nIndex < nLastIndex AndAlso
                                  CBool(aryToHighlight.GetValue(nIndex)) = bBoldValue)
                            oStringBuilder.Append(Me.Text.Chars(nIndex))
                            nIndex += 1
                        Loop


                        ' Unhighlighted Runs are set to black, not to the control's Foreground.
                        ' Tag keeps the flag so the restyle methods can find highlighted Runs
                        ' later.
                        runText = New Run With {.Text = oStringBuilder.ToString(),
                                                    .Foreground = If(bBoldValue, Me.HighlightBrush, Brushes.Black),
                                                    .FontWeight = If(bBoldValue, Me.HighlightFontWeight, FontWeights.Normal),
                                                    .Tag = bBoldValue}
                    End If
                    Me.TextBlock.Inlines.Add(runText)
                Loop
            Else
                ' The same plain-text fallback used when no term matched.
                Me.TextBlock.Text = Me.Text
            End If

        End Sub

        ''' <summary>
        ''' Set in all inline-run elements the right brush
        ''' </summary>
        Private Sub UpdateHighlightBrush()
            ' Only Runs built as highlighted have Tag True. Plain Runs, including the capped
            ' remainder, have False, and text set through TextBlock.Text has no Tag, so it is
            ' skipped.
            For Each oInline As Inline In Me.TextBlock.Inlines
                If (
                    Not IsNothing(oInline.Tag) AndAlso _
                    CBool(oInline.Tag) = True _
                    ) Then
                    oInline.Foreground = Me.HighlightBrush
                End If
            Next
        End Sub

        ''' <summary>
        ''' Set in all inline-run elements the right FontWeight
        ''' </summary>
        Private Sub UpdateHighlightFontWeight()
            ' The same Tag test as UpdateHighlightBrush, applied to FontWeight.
            For Each oInline As Inline In Me.TextBlock.Inlines
                If (
                    Not IsNothing(oInline.Tag) AndAlso _
                    CBool(oInline.Tag) = True _
                    ) Then
                    oInline.FontWeight = Me.HighlightFontWeight
                End If
            Next
        End Sub


#End Region ' Private Methods

    End Class
End Namespace
