' Adapts an ApplicationSettingsBase object to ISettings by mapping a section and property pair
' onto one settings property name. Reads return a value only if the per-user config file already
' names that setting; writes assign and save at once.
Imports System.Configuration
Imports Common.Interfaces

Namespace Classes
    Public Class UserConfigSettings : Implements ISettings
        Private ReadOnly Property MySettings As ApplicationSettingsBase

        Public Sub New(ByVal pMySettings As ApplicationSettingsBase)
            Me.MySettings = pMySettings 'My.Settings
        End Sub

        Public Function ReadSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pDataType As Type) As Object Implements ISettings.ReadSetting

            ' Dots become underscores: section "Grid" and property "Col.Width" give
            ' "Grid_Col_Width"; an empty section uses the property alone.
            Dim _PropertyName As String
            If String.IsNullOrEmpty(pstrSection) Then
                _PropertyName = pstrProperty.Replace(".", "_")
            Else
                _PropertyName = String.Concat(pstrSection, "_", pstrProperty).Replace(".", "_")
            End If

            Dim _customConfiguration As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)

            If IO.File.Exists(_customConfiguration.FilePath) Then
                Dim _xmlDoc As XDocument = XDocument.Load(_customConfiguration.FilePath)
                Dim _xAttr As XAttribute = _xmlDoc.Descendants("setting").Attributes("name").FirstOrDefault(Function(a) a.Value = _PropertyName)
                If Not IsNothing(_xAttr) Then
                    ' Until the user file holds an entry, even a setting with a default value
                    ' reads as Nothing.
                    Return MySettings(_PropertyName)
                End If
            End If
            Return Nothing
        End Function

        Public Sub WriteSetting(ByVal pstrSection As String, ByVal pstrProperty As String, ByVal pValue As Object) Implements ISettings.WriteSetting

            Dim _PropertyName As String
            If String.IsNullOrEmpty(pstrSection) Then
                _PropertyName = pstrProperty.Replace(".", "_")
            Else
                _PropertyName = String.Concat(pstrSection, "_", pstrProperty).Replace(".", "_")
            End If

            'Update
            MySettings(_PropertyName) = pValue
            ' Each WriteSetting call persists all settings immediately.
            MySettings.Save()
        End Sub
    End Class
End Namespace
