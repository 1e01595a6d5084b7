' Holds global settings on top of EinstellungenBase: service addresses and a registration code,
' one flag per release recording whether that release's start-up updates have run, and the state
' and progress of a running update. Every setter keeps a backing field and calls OnPropertyChanged
' with the name constant only when the value differs, so a bound view sees each change once.
' UpdateState, the two progress counters and the two messages together describe one update run,
' but nothing here ties their values to each other.
Namespace Common.VB.Data.Entities
Public Class XPASGlobalEinstellungen
    Inherits EinstellungenBase

    Public Const WebServerAdressePropertyName = "WebServerAdresse"
    Private _WebServerAdresse As String = ""
    Public Property WebServerAdresse As String
        Get
            Return _WebServerAdresse
        End Get
        Set(value As String)
            ' Nothing becomes an empty string. No length cut, trimming or format check is done, so
            ' the address is stored exactly as passed, and a change of letter case alone counts as
            ' a change.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _WebServerAdresse) Then
                _WebServerAdresse = e
                OnPropertyChanged(WebServerAdressePropertyName)
            End If
        End Set
    End Property

    Public Const DatenWebServiceBaseUrlPropertyName = "DatenWebServiceBaseUrl"
    Private _DatenWebServiceBaseUrl As String = ""
    Public Property DatenWebServiceBaseUrl As String
        Get
            Return _DatenWebServiceBaseUrl
        End Get
        Set(value As String)
            ' The base URL is kept verbatim: no slash is added or removed, so the stored text is
            ' exactly what the caller set.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _DatenWebServiceBaseUrl) Then
                _DatenWebServiceBaseUrl = e
                OnPropertyChanged(DatenWebServiceBaseUrlPropertyName)
            End If
        End Set
    End Property

    Public Const SyncWebServiceBaseUrlPropertyName = "SyncWebServiceBaseUrl"
    Private _SyncWebServiceBaseUrl As String = ""
    Public Property SyncWebServiceBaseUrl As String
        Get
            Return _SyncWebServiceBaseUrl
        End Get
        Set(value As String)
            ' This follows the same rule as the other base URLs: Nothing becomes an empty string
            ' and any other text is stored unchanged.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _SyncWebServiceBaseUrl) Then
                _SyncWebServiceBaseUrl = e
                OnPropertyChanged(SyncWebServiceBaseUrlPropertyName)
            End If
        End Set
    End Property

    Public Const RegKeyCodePropertyName = "RegKeyCode"
    Private _RegKeyCode As String = ""
    Public Property RegKeyCode As String
        Get
            Return _RegKeyCode
        End Get
        Set(value As String)
            ' The registration code is handled like the addresses: Nothing becomes an empty
            ' string, and any other text is stored and compared ordinally.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _RegKeyCode) Then
                _RegKeyCode = e
                OnPropertyChanged(RegKeyCodePropertyName)
            End If
        End Set
    End Property

    Public Const OnlineUnterschriftWebServiceBaseUrlPropertyName = "OnlineUnterschriftWebServiceBaseUrl"
    Private _OnlineUnterschriftWebServiceBaseUrl As String = ""
    Public Property OnlineUnterschriftWebServiceBaseUrl As String
        Get
            Return _OnlineUnterschriftWebServiceBaseUrl
        End Get
        Set(value As String)
            ' The value stays an empty string until it is assigned. Assigning Nothing afterwards
            ' resets it to an empty string and notifies once.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _OnlineUnterschriftWebServiceBaseUrl) Then
                _OnlineUnterschriftWebServiceBaseUrl = e
                OnPropertyChanged(OnlineUnterschriftWebServiceBaseUrlPropertyName)
            End If
        End Set
    End Property

    Public Const AdminWebServiceBaseUrlPropertyName = "AdminWebServiceBaseUrl"
    Private _AdminWebServiceBaseUrl As String = ""
    Public Property AdminWebServiceBaseUrl As String
        Get
            Return _AdminWebServiceBaseUrl
        End Get
        Set(value As String)
            ' This setter uses the same null handling and ordinal comparison as the other
            ' addresses.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _AdminWebServiceBaseUrl) Then
                _AdminWebServiceBaseUrl = e
                OnPropertyChanged(AdminWebServiceBaseUrlPropertyName)
            End If
        End Set
    End Property

    Public Const DokuAppWebServiceBaseUrlPropertyName = "DokuAppWebServiceBaseUrl"
    Private _DokuAppWebServiceBaseUrl As String = ""
    Public Property DokuAppWebServiceBaseUrl As String
        Get
            Return _DokuAppWebServiceBaseUrl
        End Get
        Set(value As String)
            ' This is the last of the service addresses and follows the same pattern, with no
            ' validation.
            Dim e As String = If(value, "")
            If Not String.Equals(e, _DokuAppWebServiceBaseUrl) Then
                _DokuAppWebServiceBaseUrl = e
                OnPropertyChanged(DokuAppWebServiceBaseUrlPropertyName)
            End If
        End Set
    End Property


    Public Const Update_18_11_0_DonePropertyName = "Update_18_11_0_Done"
    ''' <summary>
    ''' Each Update_..._Done flag starts False. Its setter accepts both directions, notifying when
    ''' the flag switches to True and again if it is set back to False.
    ''' </summary>
    Private _Update_18_11_0_Done As Boolean = False
    ''' <summary>
    ''' Steuert, ob die Updates, die in Version 18.11.0 notwendig wurden, bereits beim Start in MainWinView ausgeführt wurden.
    ''' </summary>
    ''' <remarks>
    ''' Neuer Wert ab Version 18.11.0; 
    ''' </remarks>
    Public Property Update_18_11_0_Done As Boolean
        Get
            Return _Update_18_11_0_Done
        End Get
        Set(value As Boolean)
            If value <> _Update_18_11_0_Done Then
                _Update_18_11_0_Done = value
                OnPropertyChanged(Update_18_11_0_DonePropertyName)
            End If
        End Set
    End Property

    Public Const Update_22_05_0_DonePropertyName = "Update_22_05_0_Done"
    Private _Update_22_05_0_Done As Boolean = False
    ''' <summary>
    ''' Steuert, ob die Updates, die in Version 22.05.0 notwendig wurden, bereits beim Start in MainWinView ausgeführt wurden.
    ''' </summary>
    ''' <remarks>
    ''' Neuer Wert ab Version 22.05.0; 
    ''' </remarks>
    Public Property Update_22_05_0_Done As Boolean
        Get
            Return _Update_22_05_0_Done
        End Get
        Set(value As Boolean)
            ' Only a real change notifies, so marking the flag True a second time raises nothing.
            If value <> _Update_22_05_0_Done Then
                _Update_22_05_0_Done = value
                OnPropertyChanged(Update_22_05_0_DonePropertyName)
            End If
        End Set
    End Property

    Public Const Update_24_09_0_DonePropertyName = "Update_24_09_0_Done"
    Private _Update_24_09_0_Done As Boolean = False
    ''' <summary>
    ''' Steuert, ob die Updates, die in Version 24.09.0 notwendig wurden, bereits beim Start in MainWinView ausgeführt wurden.
    ''' </summary>
    ''' <remarks>
    ''' Neuer Wert ab Version 24.09.0; 
    ''' </remarks>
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

    Public Const Update_24_09_1_DonePropertyName = "Update_24_09_1_Done"
    Private _Update_24_09_1_Done As Boolean = False
    ''' <summary>
    ''' Steuert, ob die Updates, die in Version 24.09.1 notwendig wurden, bereits beim Start in MainWinView ausgeführt wurden.
    ''' </summary>
    ''' <remarks>
    ''' Neuer Wert ab Version 24.09.0; 
    ''' </remarks>
    Public Property Update_24_09_1_Done As Boolean
        Get
            Return _Update_24_09_1_Done
        End Get
        Set(value As Boolean)
            ' This flag follows the same change check as the other Update_..._Done flags and is
            ' independent of them.
            If value <> _Update_24_09_1_Done Then
                _Update_24_09_1_Done = value
                OnPropertyChanged(Update_24_09_1_DonePropertyName)
            End If
        End Set
    End Property

    Public Const UpdateStatePropertyName = "UpdateState"
    ''' <summary>
    ''' The state starts at EnumPASUpdateState.None. Enum values are compared by their underlying
    ''' number, so a value cast from any Integer, even one not named in the enum, is accepted and
    ''' notified.
    ''' </summary>
    Private _UpdateState As EnumPASUpdateState = EnumPASUpdateState.None
    Public Property UpdateState As EnumPASUpdateState
        Get
            Return _UpdateState
        End Get
        Set(value As EnumPASUpdateState)
            If value <> _UpdateState Then
                _UpdateState = value
                OnPropertyChanged(UpdateStatePropertyName)
            End If
        End Set
    End Property

    Public Const UpdateProgressStepsCountPropertyName = "UpdateProgressStepsCount"
    ''' <summary>
    ''' The step count and the current step both start at 0 and take any Integer. Keeping the
    ''' current step between 0 and the count is left to the code that drives the update.
    ''' </summary>
    Private _UpdateProgressStepsCount As Integer = 0
    Public Property UpdateProgressStepsCount As Integer
        Get
            Return _UpdateProgressStepsCount
        End Get
        Set(value As Integer)
            If value <> _UpdateProgressStepsCount Then
                _UpdateProgressStepsCount = value
                OnPropertyChanged(UpdateProgressStepsCountPropertyName)
            End If
        End Set
    End Property

    Public Const UpdateProgressCurrentStepPropertyName = "UpdateProgressCurrentStep"
    Private _UpdateProgressCurrentStep As Integer = 0
    Public Property UpdateProgressCurrentStep As Integer
        Get
            Return _UpdateProgressCurrentStep
        End Get
        Set(value As Integer)
            ' With a count of 5, setting the step to 1 through 5 in turn raises five
            ' notifications, and setting 5 again raises none.
            If value <> _UpdateProgressCurrentStep Then
                _UpdateProgressCurrentStep = value
                OnPropertyChanged(UpdateProgressCurrentStepPropertyName)
            End If
        End Set
    End Property

    Public Const UpdateProgressMsg1PropertyName = "UpdateProgressMsg1"
    Private _UpdateProgressMsg1 As String = ""
    Public Property UpdateProgressMsg1 As String
        Get
            Return _UpdateProgressMsg1
        End Get
        Set(value As String)
            ' Unlike the other string properties, Nothing is not replaced here. VB's <> treats
            ' Nothing like an empty string, so setting Nothing while the message is empty changes
            ' nothing. Setting Nothing over a text stores Nothing, which the getter then returns.
            If value <> _UpdateProgressMsg1 Then
                _UpdateProgressMsg1 = value
                OnPropertyChanged(UpdateProgressMsg1PropertyName)
            End If
        End Set
    End Property

    Public Const UpdateProgressMsg2PropertyName = "UpdateProgressMsg2"
    Private _UpdateProgressMsg2 As String = ""
    Public Property UpdateProgressMsg2 As String
        Get
            Return _UpdateProgressMsg2
        End Get
        Set(value As String)
            ' This uses the same comparison as UpdateProgressMsg1, so after a set the second
            ' message can also hold Nothing.
            If value <> _UpdateProgressMsg2 Then
                _UpdateProgressMsg2 = value
                OnPropertyChanged(UpdateProgressMsg2PropertyName)
            End If
        End Set
    End Property
End Class
End Namespace
