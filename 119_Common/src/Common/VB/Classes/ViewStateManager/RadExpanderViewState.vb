Imports Common.VB.Interfaces
Imports System.Windows
Imports Telerik.Windows.Controls

Namespace Common.VB.Classes.ViewStateManager

	''' <summary>
	''' Persists whether a Telerik RadExpander is open, as a yes/no user setting.
	''' </summary>
	Public Class RadExpanderViewState
		Inherits ViewStateBase

#Region "Private properties"

		Private Property IsExpanded As Boolean

#End Region

#Region "Constructors"

		''' <summary>
		''' Initializes a new instance of the <see cref="RadExpanderViewState"/> class.
		''' </summary>
		Public Sub New()

			MyBase.New()
			IsExpanded = False

		End Sub

		''' <summary>
		''' Initializes a new instance of the <see cref="RadExpanderViewState"/> class.
		''' </summary>
		''' <param name="pstrViewName">Name of the m_str view.</param>
		''' <param name="pstrExpanderName">Name of the m_str expander.</param>
		''' <param name="pSettings">The m_ settings.</param>
		Public Sub New(ByVal pstrViewName As String, ByVal pstrExpanderName As String, ByVal pSettings As ISettings)

			MyBase.New(pstrViewName, pstrExpanderName, pSettings)
			IsExpanded = False

		End Sub

#End Region

		''' <summary>
		''' Loads the persisted state.
		''' </summary>
		Public Overrides Sub Load()

			Dim obj As Object = Nothing
			obj = Settings.ReadSetting(ViewName, ControlName, GetType(Boolean))
			' A missing or unparseable setting leaves IsExpanded unchanged, which is False after
			' construction, so the expander then starts collapsed.
			If Not IsNothing(obj) Then

				IsExpanded = CBool(obj)

			End If

		End Sub

		''' <summary>
		''' Maps the state from a view.
		''' </summary>
		''' <param name="pSourceView">The source view.</param>
		Public Overrides Sub MapFromView(ByVal pSourceView As FrameworkElement)

			' CType throws if the found control is not a RadExpander.
			Dim expander = CType(FindControl(pSourceView), RadExpander)
			IsExpanded = expander.IsExpanded

		End Sub

		''' <summary>
		''' Maps the state to a view.
		''' </summary>
		''' <param name="pDestView">The P _ DEST _ view.</param>
		Public Overrides Sub MapToView(ByVal pDestView As FrameworkElement)

			Dim expander = CType(FindControl(pDestView), RadExpander)
			expander.IsExpanded = IsExpanded

		End Sub

		''' <summary>
		''' Persists the state.
		''' </summary>
		Public Overrides Sub Save()

			' Written as "True" or "False" by WriteSetting, which the Boolean read in Load parses
			' back.
			Settings.WriteSetting(ViewName, ControlName, IsExpanded)

		End Sub

	End Class

End Namespace
