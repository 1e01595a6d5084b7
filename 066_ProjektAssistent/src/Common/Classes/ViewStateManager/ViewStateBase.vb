' Base class for objects that save and load settings for one view inside a window. The window
' name, view name and settings collection are set once in the constructor, and every read or write
' goes through them. Each setting name gets the view name and an underscore in front, and the
' window name is passed as the first argument. So two views in the same window keep separate keys:
' ViewName "grdMain" and setting "Width" give the key "grdMain_Width".
Imports ProjektAssistent
Namespace Global.Common.Classes.ViewStateManager
Public Class ViewStateBase

    Private _strWindowName As String
    Protected Property WindowName As String
        Get
            Return _strWindowName
        End Get
        Set(value As String)
            _strWindowName = value
        End Set
    End Property

    Private _strViewName As String
    Protected Property ViewName As String
        Get
            Return _strViewName
        End Get
        Set(ByVal value As String)
            Me._strViewName = value
        End Set
    End Property

    Private _objUserSettings As PABaseLib.clsSettingsCollection
    Protected Property UserSettings As PABaseLib.clsSettingsCollection
        Get
            Return Me._objUserSettings
        End Get
        Set(value As PABaseLib.clsSettingsCollection)
            Me._objUserSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is checked here; if pSettingsCollection is Nothing, the first ReadSetting or
    ''' WriteSetting call fails with a NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal pstrWindowName As String, pstrViewName As String, pSettingsCollection As PABaseLib.clsSettingsCollection)
        Me.WindowName = pstrWindowName
        Me.ViewName = pstrViewName
        Me.UserSettings = pSettingsCollection
    End Sub

    ''' <summary>
    ''' Typed read; pDefaultValue is handed to the collection together with the prefixed key.
    ''' </summary>
    Protected Function ReadSetting(Of T)(ByVal pstrSettingName As String, ByVal pDefaultValue As T) As T
        Return Me.UserSettings.ReadSetting(Of T)(Me.WindowName, Me.ViewName & "_" & pstrSettingName, pDefaultValue)
    End Function

    Protected Function ReadSetting(pstrSettingName As String) As Object
        Return Me.UserSettings.ReadSetting(Me.WindowName, Me.ViewName & "_" & pstrSettingName)
    End Function

    ''' <summary>
    ''' Untyped read that passes the wanted type to the collection instead of a default, and returns
    ''' Object.
    ''' </summary>
    Protected Function ReadSetting(pstrSettingName As String, T As System.Type) As Object
        Return Me.UserSettings.ReadSetting(Me.WindowName, Me.ViewName & "_" & pstrSettingName, T)
    End Function

    Protected Sub WriteSetting(pstrSettingName As String, ByVal pValue As Object)
        Me.UserSettings.WriteSetting(Me.WindowName, Me.ViewName & "_" & pstrSettingName, pValue)
    End Sub

End Class
End Namespace
