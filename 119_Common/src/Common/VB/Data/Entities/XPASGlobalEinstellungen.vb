Namespace Common.VB.Data.Entities
''' <summary>
''' Settings entity whose properties raise a change notification only when the stored value actually
''' differs. Assigning the current value again does nothing for listeners.
''' </summary>
Public Class XPASGlobalEinstellungen
	Inherits EinstellungenBase

	''' <summary>
	''' Each constant must match its property name exactly, because it is the name passed to
	''' OnPropertyChanged. Renaming a property without its constant leaves listeners watching the
	''' old name.
	''' </summary>
	Public Const AdminWebServiceBaseUrlPropertyName As String = "AdminWebServiceBaseUrl"
	Public Const DatenWebServiceBaseUrlPropertyName As String = "DatenWebServiceBaseUrl"
	Public Const DokuAppWebServiceBaseUrlPropertyName As String = "DokuAppWebServiceBaseUrl"
	Public Const OnlineUnterschriftWebServiceBaseUrlPropertyName As String = "OnlineUnterschriftWebServiceBaseUrl"
	Public Const RegKeyCodePropertyName As String = "RegKeyCode"
	Public Const SyncWebServiceBaseUrlPropertyName As String = "SyncWebServiceBaseUrl"
	Public Const UpdateProgressCurrentStepPropertyName As String = "UpdateProgressCurrentStep"
	Public Const UpdateProgressMsg1PropertyName As String = "UpdateProgressMsg1"
	Public Const UpdateProgressMsg2PropertyName As String = "UpdateProgressMsg2"
	Public Const UpdateProgressStepsCountPropertyName As String = "UpdateProgressStepsCount"
	Public Const UpdateStatePropertyName As String = "UpdateState"
	Public Const Update_18_11_0_DonePropertyName As String = "Update_18_11_0_Done"
	Public Const Update_22_05_0_DonePropertyName As String = "Update_22_05_0_Done"
	Public Const Update_24_09_0_DonePropertyName As String = "Update_24_09_0_Done"
	Public Const Update_24_09_1_DonePropertyName As String = "Update_24_09_1_Done"
	Public Const WebServerAdressePropertyName As String = "WebServerAdresse"

	''' <summary>
	''' String fields start as "". Most string setters replace Nothing with "", so those getters
	''' never return Nothing. UpdateProgressMsg1 and UpdateProgressMsg2 are the exceptions.
	''' </summary>
	Private _AdminWebServiceBaseUrl As String = ""
	Private _DatenWebServiceBaseUrl As String = ""
	Private _DokuAppWebServiceBaseUrl As String = ""
	Private _OnlineUnterschriftWebServiceBaseUrl As String = ""
	Private _RegKeyCode As String = ""
	Private _SyncWebServiceBaseUrl As String = ""
	Private _UpdateProgressCurrentStep As Integer = 0
	Private _UpdateProgressMsg1 As String = ""
	Private _UpdateProgressMsg2 As String = ""
	Private _UpdateProgressStepsCount As Integer = 0
	Private _UpdateState As EnumPASUpdateState = EnumPASUpdateState.None
	Private _Update_18_11_0_Done As Boolean = False
	Private _Update_22_05_0_Done As Boolean = False
	Private _Update_24_09_0_Done As Boolean = False
	Private _Update_24_09_1_Done As Boolean = False
	Private _WebServerAdresse As String = ""

	''' <summary>
	''' Gets or sets the value of the AdminWebServiceBaseUrl field.
	''' </summary>
	Public Property AdminWebServiceBaseUrl As String
		Get
			Return _AdminWebServiceBaseUrl
		End Get
		Set(value As String)
			' Nothing is turned into "" before the comparison, so setting Nothing or "" counts as
			' the same change and notifies at most once.
			value = If(value, "")
			' String.Equals compares ordinally and case-sensitively, so a change in letter case
			' alone counts as a change and notifies.
			If Not String.Equals(_AdminWebServiceBaseUrl, value) Then
				_AdminWebServiceBaseUrl = value
				OnPropertyChanged(AdminWebServiceBaseUrlPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the DatenWebServiceBaseUrl field.
	''' </summary>
	Public Property DatenWebServiceBaseUrl As String
		Get
			Return _DatenWebServiceBaseUrl
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(_DatenWebServiceBaseUrl, value) Then
				_DatenWebServiceBaseUrl = value
				OnPropertyChanged(DatenWebServiceBaseUrlPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the DokuAppWebServiceBaseUrl field.
	''' </summary>
	Public Property DokuAppWebServiceBaseUrl As String
		Get
			Return _DokuAppWebServiceBaseUrl
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(_DokuAppWebServiceBaseUrl, value) Then
				_DokuAppWebServiceBaseUrl = value
				OnPropertyChanged(DokuAppWebServiceBaseUrlPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the OnlineUnterschriftWebServiceBaseUrl field.
	''' </summary>
	Public Property OnlineUnterschriftWebServiceBaseUrl As String
		Get
			Return _OnlineUnterschriftWebServiceBaseUrl
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(_OnlineUnterschriftWebServiceBaseUrl, value) Then
				_OnlineUnterschriftWebServiceBaseUrl = value
				OnPropertyChanged(OnlineUnterschriftWebServiceBaseUrlPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the RegKeyCode field.
	''' </summary>
	Public Property RegKeyCode As String
		Get
			Return _RegKeyCode
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(_RegKeyCode, value) Then
				_RegKeyCode = value
				OnPropertyChanged(RegKeyCodePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the SyncWebServiceBaseUrl field.
	''' </summary>
	Public Property SyncWebServiceBaseUrl As String
		Get
			Return _SyncWebServiceBaseUrl
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(_SyncWebServiceBaseUrl, value) Then
				_SyncWebServiceBaseUrl = value
				OnPropertyChanged(SyncWebServiceBaseUrlPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the UpdateProgressCurrentStep field.
	''' </summary>
	Public Property UpdateProgressCurrentStep As Integer
		Get
			Return _UpdateProgressCurrentStep
		End Get
		Set(value As Integer)
			' No range is enforced here. Negative values, or a step beyond
			' UpdateProgressStepsCount, are stored as given.
			If value <> _UpdateProgressCurrentStep Then
				_UpdateProgressCurrentStep = value
				OnPropertyChanged(UpdateProgressCurrentStepPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the UpdateProgressMsg1 field.
	''' </summary>
	Public Property UpdateProgressMsg1 As String
		Get
			Return _UpdateProgressMsg1
		End Get
		Set(value As String)
			' Unlike the other string setters, this one stores Nothing as is. The VB <> operator
			' treats Nothing and "" as equal. So a field set from "abc" to Nothing holds Nothing,
			' and setting it to "" afterwards neither notifies nor changes it.
			If value <> _UpdateProgressMsg1 Then
				_UpdateProgressMsg1 = value
				OnPropertyChanged(UpdateProgressMsg1PropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the UpdateProgressMsg2 field.
	''' </summary>
	Public Property UpdateProgressMsg2 As String
		Get
			Return _UpdateProgressMsg2
		End Get
		Set(value As String)
			' Nothing is handled the same way as in UpdateProgressMsg1. It is not turned into "",
			' and a switch between Nothing and "" is not detected.
			If value <> _UpdateProgressMsg2 Then
				_UpdateProgressMsg2 = value
				OnPropertyChanged(UpdateProgressMsg2PropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the UpdateProgressStepsCount field.
	''' </summary>
	Public Property UpdateProgressStepsCount As Integer
		Get
			Return _UpdateProgressStepsCount
		End Get
		Set(value As Integer)
			' The default is 0, and nothing here ties this count to UpdateProgressCurrentStep.
			If value <> _UpdateProgressStepsCount Then
				_UpdateProgressStepsCount = value
				OnPropertyChanged(UpdateProgressStepsCountPropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the UpdateState field.
	''' </summary>
	Public Property UpdateState As EnumPASUpdateState
		Get
			Return _UpdateState
		End Get
		Set(value As EnumPASUpdateState)
			' Starts as EnumPASUpdateState.None. Only a different enum value raises a
			' notification.
			If value <> _UpdateState Then
				_UpdateState = value
				OnPropertyChanged(UpdateStatePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the Update_18_11_0_Done field.
	''' </summary>
	Public Property Update_18_11_0_Done As Boolean
		Get
			Return _Update_18_11_0_Done
		End Get
		Set(value As Boolean)
			' The done flags are independent of each other and of UpdateState. Resetting one to
			' False also notifies.
			If value <> _Update_18_11_0_Done Then
				_Update_18_11_0_Done = value
				OnPropertyChanged(Update_18_11_0_DonePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the Update_22_05_0_Done field.
	''' </summary>
	Public Property Update_22_05_0_Done As Boolean
		Get
			Return _Update_22_05_0_Done
		End Get
		Set(value As Boolean)
			If value <> _Update_22_05_0_Done Then
				_Update_22_05_0_Done = value
				OnPropertyChanged(Update_22_05_0_DonePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the Update_24_09_0_Done field.
	''' </summary>
	Public Property Update_24_09_0_Done As Boolean
		Get
			Return _Update_24_09_0_Done
		End Get
		Set(value As Boolean)
			If value <> _Update_24_09_0_Done Then
				_Update_24_09_0_Done = value
				OnPropertyChanged(Update_24_09_0_DonePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the Update_24_09_1_Done field.
	''' </summary>
	Public Property Update_24_09_1_Done As Boolean
		Get
			Return _Update_24_09_1_Done
		End Get
		Set(value As Boolean)
			If value <> _Update_24_09_1_Done Then
				_Update_24_09_1_Done = value
				OnPropertyChanged(Update_24_09_1_DonePropertyName)
			End If
		End Set
	End Property

	''' <summary>
	''' Gets or sets the value of the WebServerAdresse field.
	''' </summary>
	Public Property WebServerAdresse As String
		Get
			Return _WebServerAdresse
		End Get
		Set(value As String)
			value = If(value, "")
			If Not String.Equals(_WebServerAdresse, value) Then
				_WebServerAdresse = value
				OnPropertyChanged(WebServerAdressePropertyName)
			End If
		End Set
	End Property

End Class
End Namespace
