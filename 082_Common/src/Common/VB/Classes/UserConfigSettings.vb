Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports Common.VB.Interfaces

Namespace Common.VB.Classes

''' <summary>
''' Persists a setting in the app.config
''' </summary>
''' <remarks>
''' We can't work with an XML file under version control for writing the app settings 
''' as we never know if the current user is allowed to write that file.
''' So writing settings using this class could fail.
''' </remarks>
Public Class UserConfigSettings
    Implements ISettings

#Region "Properties"

    Private ReadOnly Property MySettings As ApplicationSettingsBase

#End Region

#Region "Constructor"


    Public Sub New(pMySettings As ApplicationSettingsBase)
        _MySettings = pMySettings
    End Sub

#End Region

#Region "Implementation of ISettings"

    Public Function ReadSetting(pstrSection As String, pstrProperty As String, pDataType As Type) As Object Implements ISettings.ReadSetting
        ' Section and property are joined with an underscore and dots are replaced, e.g. section
        ' "Db.Main" with property "Timeout" gives "Db_Main_Timeout". With no section only the
        ' property is used. WriteSetting must build the same name.
        Dim strPropertyName As String = $"{If(Not String.IsNullOrEmpty(pstrSection), pstrSection & "_", "")}{pstrProperty}".Replace(".", "_")
        Dim localConfig As Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal)

        ' Check if the user config exists
        If File.Exists(localConfig.FilePath) Then
            Dim xDoc As XDocument = XDocument.Load(localConfig.FilePath)
            ' Only the presence of the name in the per-user file matters here. The value itself
            ' comes from MySettings.
            Dim strPropertyNameAttribute = xDoc.Descendants("setting").Attributes("name").FirstOrDefault(Function(a) a.Value = strPropertyName)

            ' If the property is in the user settings file, read it
            If Not IsNothing(strPropertyNameAttribute) Then
                ' Returned only when the user overrode the setting, so Nothing tells the caller to
                ' fall back to its default.
                Return MySettings(strPropertyName)
            End If
        End If

        ' Property was not overridden by the user, or the user settings file does not exist
        Return Nothing
    End Function

    Public Sub WriteSetting(pstrSection As String, pstrProperty As String, pValue As Object) Implements ISettings.WriteSetting
        Dim strPropertyName As String = $"{If(Not String.IsNullOrEmpty(pstrSection), pstrSection & "_", "")}{pstrProperty}".Replace(".", "_")
        MySettings(strPropertyName) = pValue
        ' Save persists to the per-user config file, which is the file ReadSetting inspects.
        MySettings.Save()
    End Sub

#End Region

End Class

End Namespace
