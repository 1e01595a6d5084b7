Imports System.IO
Imports Microsoft.Win32

Namespace Utils

''' <summary>
''' Reads and writes the per-program FEATURE_BROWSER_EMULATION entry under HKCU. The entry is keyed
''' by the executable's file name.
''' </summary>
Module WebControlHelper

#Region "Members"

    ' ReSharper disable once InconsistentNaming
    Private Const mBrowserEmulationKey As String = "SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION"
    ' ReSharper disable once InconsistentNaming
    Private Const mInternetExplorerRootKey As String = "SOFTWARE\Microsoft\Internet Explorer"

#End Region

#Region "Methods"

    ''' <summary>
    '''   Gets the current Internet Explorer compatiblity mode for the executing app.
    ''' </summary>
    ''' <returns>The current Internet Explorer compatibility mode or <see cref="InternetExplorerCompatibilityMode.Default" /> if the mode is not specified.</returns>
    Function GetInternetExplorerCompatibilityMode() As InternetExplorerCompatibilityMode
        Try
            Using regFeature As RegistryKey = Registry.CurrentUser.OpenSubKey(mBrowserEmulationKey, True)

            If regFeature IsNot Nothing Then
                ' If the path is not correct or
                ' if the user haven't visited the page it will not be there.
                Dim programName As String = Path.GetFileName(Environment.GetCommandLineArgs()(0))
                Dim value = regFeature.GetValue(programName, Nothing)

                If value IsNot Nothing Then
                    ' The stored DWORD is cast unchecked, so a number outside the enum passes
                    ' through as is.
                    Return CType(Convert.ToInt32(value), InternetExplorerCompatibilityMode)
                End If
            End If
            End Using
            Return InternetExplorerCompatibilityMode.Default
        Catch ex As Exception
            Return InternetExplorerCompatibilityMode.Default
        End Try
    End Function

    ''' <summary>
    '''   Sets the highest possible compatiblity mode.
    ''' </summary>
    ''' <param name="preferedIeModes">The prefered modes ordered from highest to lowest.</param>
    ''' <returns>True if success otherwise false.</returns>
    Function SetHighestPossibleInternetExplorerCompatibilityMode(preferedIeModes As IEnumerable(Of Integer)) As Boolean
        Dim internetExplorerVersion As Version = Nothing
        ' Opened read-only under HKLM. svcVersion is preferred, and Version is the fallback.
        Dim rootKey As RegistryKey = Registry.LocalMachine.OpenSubKey(mInternetExplorerRootKey)
        If rootKey IsNot Nothing Then
            Dim versionValue As Object = If(rootKey.GetValue("svcVersion", Nothing), rootKey.GetValue("Version", Nothing))
            If versionValue IsNot Nothing Then Version.TryParse(versionValue.ToString(), internetExplorerVersion)
        End If

        ' With no readable IE version, nothing is written and False is returned.
        If internetExplorerVersion Is Nothing Then Return False

        Dim maxIeModeForVersion As InternetExplorerCompatibilityMode

        ' Major 11 or above maps to Version11. Anything below 8 maps to Version7.
        Select Case internetExplorerVersion.Major
            Case Is >= 11
                maxIeModeForVersion = InternetExplorerCompatibilityMode.Version11
            Case 10
                maxIeModeForVersion = InternetExplorerCompatibilityMode.Version10
            Case 9
                maxIeModeForVersion = InternetExplorerCompatibilityMode.Version9
            Case 8
                maxIeModeForVersion = InternetExplorerCompatibilityMode.Version8
            Case Else
                maxIeModeForVersion = InternetExplorerCompatibilityMode.Version7
        End Select

        ' Fallback when no preferred mode fits. The comparisons below depend on the enum's numeric
        ' order.
        Dim nextLowerIeMode As InternetExplorerCompatibilityMode = InternetExplorerCompatibilityMode.Version7

        ' The first preferred mode that the installed version supports and that is above Version7
        ' wins. Example: preferences Version11, Version10 on IE 10 give Version10.
        For Each ieMode As InternetExplorerCompatibilityMode In preferedIeModes
            If ieMode <= maxIeModeForVersion AndAlso nextLowerIeMode < ieMode Then
                nextLowerIeMode = ieMode
                Exit For
            End If
        Next

        Dim currentMode As InternetExplorerCompatibilityMode = GetInternetExplorerCompatibilityMode()
        ' Skips the registry write when the mode is already set.
        If currentMode.Equals(nextLowerIeMode) Then
            Return True
        Else
            Return SetInternetExplorerCompatibilityMode(nextLowerIeMode)
        End If
    End Function

    ''' <summary>
    '''   Sets the Internet Explorer compatibility mode for the executing app to the default or a supported mode.
    ''' </summary>
    ''' <remarks>
    '''   On 64-bit machines the 64-bit or WebBrowser process should be reset.
    ''' </remarks>
    ''' <param name="compatibilityMode">The compatibility mode to apply.</param>
    ''' <returns>True if the mode was set successfully.</returns>
    Private Function SetInternetExplorerCompatibilityMode(compatibilityMode As InternetExplorerCompatibilityMode) As Boolean
        Try
            Dim regFeature As RegistryKey = Registry.CurrentUser.OpenSubKey(mBrowserEmulationKey, True)
            If regFeature Is Nothing Then
                ' When running in runtime and the regFeature hasn't been create yet when running from Visual Studio.
                Using createdKey As RegistryKey = Registry.CurrentUser.CreateSubKey(mBrowserEmulationKey)
                End Using
                regFeature = Registry.CurrentUser.OpenSubKey(mBrowserEmulationKey, True)
            End If

            Using regFeature
            If regFeature IsNot Nothing Then
                Dim programName As String = Path.GetFileName(Environment.GetCommandLineArgs()(0))

                ' Default removes the program's value. DeleteValue with False does not throw if
                ' the value is missing.
                If compatibilityMode <> InternetExplorerCompatibilityMode.Default Then
                    regFeature.SetValue(programName, CType(compatibilityMode, Integer), RegistryValueKind.DWord)
                Else
                    regFeature.DeleteValue(programName, False)
                End If

                Return True
            End If
            End Using

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

End Module
End Namespace
