Imports System.ComponentModel
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media

Namespace Common.VB.UserControls.HighlightingTextBlock

	''' <summary>
	''' Shows Text in the inner TextBlock. Any part that matches an entry of HighlightTexts,
	''' ignoring case, gets its own Run. Highlighted runs carry Tag True, so a change of brush or
	''' weight can restyle them without matching again.
	''' </summary>
	Public Class HighlightingTextBlock

#Region " Event Methods "

		Private Shared Sub Evt_HighlightBrush_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

			' Get instance of dependency property owner.
			Dim ctrl As HighlightingTextBlock = d

			' Handle change of value.
			ctrl.UpdateHighlightBrush()

		End Sub

		Private Shared Sub Evt_HighlightFontWeight_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

			' Get instance of dependency property owner.
			Dim ctrl As HighlightingTextBlock = d

			' Handle change of value.
			ctrl.UpdateHighlightFontWeight()

		End Sub

		Private Shared Sub Evt_HighlightingEnabled_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

			' Get instance of dependency property owner.
			Dim ctrl As HighlightingTextBlock = d

			' Handle change of value.
			ctrl.ApplyHighlightings()

		End Sub

		Private Shared Sub Evt_HighlightTexts_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

			' Get instance of dependency property owner.
			Dim ctrl As HighlightingTextBlock = d

			' Handle change of value.
			ctrl.ApplyHighlightings()

		End Sub

		Private Shared Sub Evt_MaxInlines_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

			' Get instance of dependency property owner.
			Dim ctrl As HighlightingTextBlock = d

			' Handle change of value.
			ctrl.ApplyHighlightings()

		End Sub

		Private Shared Sub Evt_Text_DependencyPropertyChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)

			' Get instance of dependency property owner.
			Dim ctrl As HighlightingTextBlock = d

			' Handle change of value.
			ctrl.ApplyHighlightings()

		End Sub

#End Region

#Region " DependencyProperty - Definitions "

		''' <summary>
		''' These two handlers only restyle runs already tagged True. They never rebuild the
		''' inlines, so the new value reaches the next rebuild only through ApplyHighlightings.
		''' </summary>
		Public Shared ReadOnly HighlightBrushProperty As DependencyProperty = DependencyProperty.Register("HighlightBrush", GetType(Brush), GetType(HighlightingTextBlock), New PropertyMetadata(Nothing, AddressOf Evt_HighlightBrush_DependencyPropertyChanged))
		Public Shared ReadOnly HighlightFontWeightProperty As DependencyProperty = DependencyProperty.Register("HighlightFontWeight", GetType(FontWeight), GetType(HighlightingTextBlock), New PropertyMetadata(FontWeights.Normal, AddressOf Evt_HighlightFontWeight_DependencyPropertyChanged))
		Public Shared ReadOnly HighlightingEnabledProperty As DependencyProperty = DependencyProperty.Register("HighlightingEnabled", GetType(Boolean), GetType(HighlightingTextBlock), New PropertyMetadata(True, AddressOf Evt_HighlightingEnabled_DependencyPropertyChanged))
		Public Shared ReadOnly HighlightTextsProperty As DependencyProperty = DependencyProperty.Register("HighlightTexts", GetType(IEnumerable(Of String)), GetType(HighlightingTextBlock), New PropertyMetadata(AddressOf Evt_HighlightTexts_DependencyPropertyChanged))
		''' <summary>
		''' 0 means no limit. Otherwise the last allowed run takes the rest of the text,
		''' unhighlighted.
		''' </summary>
		Public Shared ReadOnly MaxInlinesProperty As DependencyProperty = DependencyProperty.Register("MaxInlines", GetType(Integer), GetType(HighlightingTextBlock), New PropertyMetadata(0, AddressOf Evt_MaxInlines_DependencyPropertyChanged))
		Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(HighlightingTextBlock), New PropertyMetadata(AddressOf Evt_Text_DependencyPropertyChanged))

#End Region

#Region " DependencyProperty - Accessors "

		Public Property HighlightBrush() As System.Windows.Media.Brush
			Get
				Return DirectCast(GetValue(HighlightBrushProperty), Brush)
			End Get
			Set(ByVal value As System.Windows.Media.Brush)
				SetValue(HighlightBrushProperty, value)
			End Set
		End Property

		Public Property HighlightFontWeight() As System.Windows.FontWeight
			Get
				Return DirectCast(GetValue(HighlightFontWeightProperty), FontWeight)
			End Get
			Set(ByVal value As System.Windows.FontWeight)
				SetValue(HighlightFontWeightProperty, value)
			End Set
		End Property

		Public Property HighlightingEnabled() As Boolean
			Get
				Return CBool(GetValue(HighlightingEnabledProperty))
			End Get
			Set(ByVal value As Boolean)
				SetValue(HighlightingEnabledProperty, value)
			End Set
		End Property

		Public Property HighlightTexts() As IEnumerable(Of String)
			Get
				Return DirectCast(GetValue(HighlightTextsProperty), IEnumerable(Of String))
			End Get
			Set(ByVal value As IEnumerable(Of String))
				SetValue(HighlightTextsProperty, value)
			End Set
		End Property

		Public Property MaxInlines() As Integer
			Get
				Return CInt(GetValue(MaxInlinesProperty))
			End Get
			Set(ByVal value As Integer)
				SetValue(MaxInlinesProperty, value)
			End Set
		End Property

		Public Property Text() As String
			Get
				Return CStr(GetValue(TextProperty))
			End Get
			Set(ByVal value As String)
				SetValue(TextProperty, value)
			End Set
		End Property

#End Region

		Public Sub New()

			InitializeComponent()

		End Sub

#Region " Methods "

		''' <summary>
		''' Rebuilds the inlines from scratch. It falls back to plain Text when highlighting is
		''' disabled, Text is empty, there are no terms, or nothing matches.
		''' </summary>
		Private Sub ApplyHighlightings()

			' Count enumerates HighlightTexts, and the loop below enumerates it again, so a lazy
			' sequence is evaluated twice.
			If HighlightingEnabled _
				AndAlso Not String.IsNullOrEmpty(Text) _
				AndAlso Not IsNothing(HighlightTexts) _
				AndAlso HighlightTexts.Count <> 0 Then

				' Calculate text length.
				Dim text_length As Integer = Text.Length

				' Initialize loop to determine highlighted index positons.
				Dim highlighted_index_position_flags(text_length - 1) As Boolean
				' One flag per character, so overlapping or adjacent matches of different terms
				' merge. Example: Text "abcdef" with terms "bc" and "cd" flags b..d and yields
				' runs "a", "bcd", "ef".
				Dim index_position As Integer = 0

				' Loop to determine highlighted index positons.
				Dim slight_match As Boolean = 0 = 1
				' Regex.Escape makes each term match literally, so "1.5" does not match "125". A
				' Nothing entry makes Regex.Escape throw. An empty term matches with length zero:
				' it sets slight_match but flags nothing, so the text is rebuilt as one
				' unhighlighted run.
				For Each highlight_text As String In HighlightTexts

					' Escape highlight text for accurate regular expression evaluation.
					Dim valid_highlight_text = Regex.Escape(highlight_text)

					' Match highlight text in text.
					Dim match_collection = Regex.Matches(Text, valid_highlight_text, RegexOptions.IgnoreCase)

					' Evaluate number of regular expression matches.
					If match_collection.Count > 0 Then

						' Set-Up.
						slight_match = 0 = 0

						' Loop to set index positions of highlights in text.
						For Each text_match As Match In match_collection
							' Match indexes refer to Text itself, so they always fall inside the
							' flag array.
							For index_position = text_match.Index To text_match.Index + text_match.Length - 1

								' Set index position as highlight position.
								highlighted_index_position_flags(index_position) = 0 = 0

							Next
						Next

					End If

				Next

				' Evaluate if any highlights have been found in text.
				If slight_match Then

					' Clear all inlines for manipulation.
					TextBlock.Inlines.Clear()

					' Initialize loop to manipulate inlines/runs based on highlighted index positions.
					index_position = 0
					' Each pass emits the longest stretch whose flags are all equal, so
					' highlighted and plain runs alternate.
					Dim new_run As Run

					' Loop to create inlines, runs and to identify highlights.
					While index_position < text_length

						' Create new run.

						If MaxInlines > 0 And TextBlock.Inlines.Count >= MaxInlines - 1 Then

							' The cap is reached once MaxInlines - 1 runs exist. With MaxInlines
							' 3, two runs are built normally and the third holds the remainder.
							' With MaxInlines 1, the whole text becomes one plain run.
							new_run = New Run()
							new_run.Text = Text.Substring(index_position)
							' This sets local values on the Run, so it keeps the TextBlock's
							' Foreground and FontWeight from build time and will not follow later
							' changes to them.
							new_run.Foreground = TextBlock.Foreground
							new_run.FontWeight = TextBlock.FontWeight
							' Tag False keeps the brush and weight updaters from touching this
							' remainder run.
							new_run.Tag = False

							' Set index position to final index.
							index_position = text_length

						Else

							' Intitialize string builder.
							Dim text_builder As New StringBuilder

							' define if current index position is highlighted.
							Dim highlighted As Boolean = highlighted_index_position_flags(index_position)

							' Loop to add text to string builder until highlighted position has been changed.
							While index_position < text_length AndAlso highlighted_index_position_flags(index_position) = highlighted

								' Fill string builder with current character.
								text_builder.Append(Text(index_position))

								' Increment index position in order to fill string builder with next characters. 
								index_position += 1

							End While

							' Create new run and set text from string builder.
							new_run = New Run
							new_run.Text = text_builder.ToString

							' Evaluate if text is highlight. If true, highlight text else set text back to original text.
							new_run.Foreground = If(highlighted AndAlso HighlightBrush IsNot Nothing, HighlightBrush, TextBlock.Foreground)
							' Plain runs also copy the TextBlock's values at build time.
							new_run.FontWeight = If(highlighted, HighlightFontWeight, TextBlock.FontWeight)

							' Indicate if run is highlight or not.
							new_run.Tag = highlighted

						End If

						' Add current run as text block inline.
						TextBlock.Inlines.Add(new_run)

					End While

				Else

					' No highlights found so simply set text.
					TextBlock.Text = Text

				End If

			Else

				' No highlights set so simply set text.
				TextBlock.Text = Text

			End If

		End Sub

		''' <summary>
		''' Runs created by setting TextBlock.Text have no Tag, so the plain-text fallback is left
		''' unchanged.
		''' </summary>
		Private Sub UpdateHighlightBrush()

			' Loop to update brush of inlines/runs.
			For Each text_inline As Inline In TextBlock.Inlines

				' Evaluate if current run is a highlight text.
				If Not IsNothing(text_inline.Tag) AndAlso CBool(text_inline.Tag) Then

					' Update highlight color.
					text_inline.Foreground = HighlightBrush

				End If

			Next

		End Sub

		Private Sub UpdateHighlightFontWeight()

			' Loop to update fon of inlines/runs.
			For Each text_inline As Inline In TextBlock.Inlines

				' Evaluate if current run is a highlight text.
				If Not IsNothing(text_inline.Tag) AndAlso CBool(text_inline.Tag) Then

					' Update highlight font weight.
					text_inline.FontWeight = HighlightFontWeight

				End If

			Next

		End Sub

#End Region

	End Class

End Namespace
