Imports Microsoft.Win32

Namespace Common.Classes
    ''' <summary>
    ''' Shared wrappers around Microsoft.Win32 registry access. Each public method fixes the view to
    ''' 32 or 64 bit. Each operation opens its own base key and releases it again. Errors are either
    ''' rethrown unchanged or swallowed, depending on pbolThrowException.
    ''' </summary>
    Public Class RegistryHelper

        ''' <summary>
        ''' Deletes a registry key (on 32-bit base for both 32- and 64-bit systems)
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry sub key to be deleted</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Public Shared Sub DelRegKey32(ByVal penuRegHive As RegistryHive, _
                                      ByVal pstrSubKey As String, _
                                      ByVal pbolThrowException As Boolean)

            ' On 64-bit Windows, the 32-bit view of HKLM\Software is redirected to Wow6432Node, so
            ' this targets the entries that 32-bit programs see.
            DelRegKey(penuRegHive, RegistryView.Registry32, pstrSubKey, pbolThrowException)

        End Sub

        ''' <summary>
        ''' Deletes a registry key (on 64-bit base on 64-bit systems and on 32-bit base on 32-bit systems)
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry sub key to be deleted</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Public Shared Sub DelRegKey64(ByVal penuRegHive As RegistryHive, _
                                      ByVal pstrSubKey As String, _
                                      ByVal pbolThrowException As Boolean)

            ' On a 32-bit operating system, a request for the 64-bit view returns the 32-bit view.
            DelRegKey(penuRegHive, RegistryView.Registry64, pstrSubKey, pbolThrowException)

        End Sub

        ''' <summary>
        ''' Deletes a registry key
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="penuRegView">Registry view (specifies the part of the Registry 
        '''      to be accesed on 64-bit based systems). On 32-bit based systems the
        '''      paramater has no effect.</param>
        ''' <param name="pstrSubKey">Registry sub key to be deleted</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Private Shared Sub DelRegKey(ByVal penuRegHive As RegistryHive, _
                                     ByVal penuRegView As RegistryView, _
                                     ByVal pstrSubKey As String, _
                                     ByVal pbolThrowException As Boolean)

            ' DeleteSubKey only removes keys without sub keys. A key with children raises
            ' InvalidOperationException, and missing rights raise a security or access exception.
            ' Both are handled by the Catch below.
            Try
                ' OpenBaseKey opens a new base key with a specified RegistryView instance.
                Using RegBaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

                    ' Deletes the sub key (no error if it does not exist).
                    RegBaseKey.DeleteSubKey(pstrSubKey, False)
                    ' The Using block also disposes the key, so Close only releases the handle a
                    ' little earlier.
                    RegBaseKey.Close()
                End Using
            Catch ex As Exception
                ' Throw without an argument keeps the original exception and its stack trace.
                If pbolThrowException = True Then Throw
            End Try

        End Sub

        ''' <summary>
        ''' Deletes a registry value (on 32-bit view for both 32- and 64-bit systems)
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Public Shared Sub DelRegValue32(ByVal penuRegHive As RegistryHive, _
                                        ByVal pstrSubKey As String, _
                                        ByVal pstrValueName As String, _
                                        Optional ByVal pbolThrowException As Boolean = False)
            ' Unlike DelRegKey32, pbolThrowException is optional here and defaults to silent.
            DelRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)
        End Sub

        ''' <summary>
        ''' Deletes a registry value (on 64-bit view for 64-bit systems and on 32-bit view for 32-bit systems)
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Public Shared Sub DelRegValue64(ByVal penuRegHive As RegistryHive, _
                                        ByVal pstrSubKey As String, _
                                        ByVal pstrValueName As String, _
                                        Optional ByVal pbolThrowException As Boolean = False)
            ' Unlike DelRegKey64, pbolThrowException is optional here and defaults to silent.
            DelRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)
        End Sub

        ''' <summary>
        ''' Deletes a registry value
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="penuRegView">Registry view (specifies the part of the Registry 
        '''      to be accesed on 64-bit based systems). On 32-bit based systems the
        '''      paramater has no effect.</param>
        ''' <param name="pstrSubKey">Registry SubKey</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Private Shared Sub DelRegValue(ByVal penuRegHive As RegistryHive, _
                                       ByVal penuRegView As RegistryView, _
                                       ByVal pstrSubKey As String, _
                                       ByVal pstrValueName As String, _
                                       ByVal pbolThrowException As Boolean)

            ' The sub key must be opened writable, because DeleteValue on a read-only key is
            ' refused. If the sub key does not exist, OpenSubKey returns Nothing and there is
            ' nothing to delete.
            Try
                ' OpenBaseKey opens a new base key with a specified RegistryView instance.
                Using objRegBaseKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

                    ' Using OpenSubKey below to get the value because OpenSubKey
                    ' allows you to choose a bool parameter "writeable"     
                    Using RegSubKey As RegistryKey = objRegBaseKey.OpenSubKey(pstrSubKey, True)
                        If IsNothing(RegSubKey) Then Exit Try

                        ' False means a missing value is not an error.
                        RegSubKey.DeleteValue(pstrValueName, False)

                        RegSubKey.Close()
                    End Using

                    objRegBaseKey.Close()
                End Using

            Catch ex As Exception
                ' Throw without an argument keeps the original exception and its stack trace.
                If pbolThrowException = True Then Throw
            End Try

        End Sub

        ''' <summary>
        ''' Reads a Registry-String
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>Registry-String value, if successful. Nothing if an error occured or value does not exists.</returns>
        ''' <remarks>Reading is allways done on the 32-Bit-View to read from 32- and 64-Bit-Systems</remarks>
        Public Shared Function GetRegString32(ByVal penuRegHive As RegistryHive, _
                                              ByVal pstrSubKey As String, _
                                              ByVal pstrValueName As String, _
                                              Optional ByVal pbolThrowException As Boolean = False) As String

            ' A missing key, a missing value and a swallowed error all return Nothing. Only with
            ' pbolThrowException = True can a caller tell an error apart from an absent value.
            GetRegString32 = GetRegString(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)

        End Function

        ''' <summary>
        ''' Reads a Registry-String
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>Registry-String value, if successful. Nothing if an error occured or value does not exists.</returns>
        ''' <remarks>Reading on 64-Bit-Systems is done from the 64-Bit-View. On 32-Bit-Systems this paramter has no effect.</remarks>
        Public Shared Function GetRegString64(ByVal penuRegHive As RegistryHive, _
                                              ByVal pstrSubKey As String, _
                                              ByVal pstrValueName As String, _
                                              Optional ByVal pbolThrowException As Boolean = False) As String

            ' A missing key, a missing value and a swallowed error all return Nothing, just as in
            ' GetRegString32.
            GetRegString64 = GetRegString(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)

        End Function


        ''' <summary>
        ''' Reads a Registry-String value
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="penuRegView">Registry view (specifies the part of the Registry 
        '''      to be accesed on 64-bit based systems). On 32-bit based systems the
        '''      paramater has no effect. Reading on 64-Bit-Systems with RegistryView.Default 
        '''      tryes to read from the 64- and from the 32-Bit-View. Use RegistryView.Registry32
        '''      or RegistryView.Registry64 to specify the View to be read. </param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>Registry-String value, if successful. Nothing if an error occured or value does not exists.</returns>
        Private Shared Function GetRegString(ByVal penuRegHive As RegistryHive, _
                                          ByVal penuRegView As RegistryView, _
                                          ByVal pstrSubKey As String, _
                                          ByVal pstrValueName As String, _
                                          ByVal pbolThrowException As Boolean) As String

            ' This stays Nothing unless a value was actually read.
            GetRegString = Nothing

            Try
                Dim objTemp As Object
                ' The same flag is passed on, so silent errors inside GetRegValue already come
                ' back as Nothing.
                objTemp = GetRegValue(penuRegHive, penuRegView, pstrSubKey, pstrValueName, pbolThrowException)

                If Not IsNothing(objTemp) Then
                    ' ToString turns non-string values into text. A DWORD 1 becomes "1", while
                    ' REG_MULTI_SZ and REG_BINARY give only the type name, "System.String[]" and
                    ' "System.Byte[]".
                    GetRegString = objTemp.ToString()
                End If

            Catch ex As Exception
                If pbolThrowException = True Then Throw
            End Try

        End Function

        ''' <summary>
        ''' Reads a Registry value
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>Registry value, if successful. Nothing if an error occured or value does not exists.</returns>
        ''' <remarks>Reads the value from the 32-Bit-View to read from 32- and 64-Bit-Systems</remarks>
        Public Shared Function GetRegValue32(ByVal penuRegHive As RegistryHive, _
                                             ByVal pstrSubKey As String, _
                                             ByVal pstrValueName As String, _
                                             Optional ByVal pbolThrowException As Boolean = False) As Object

            ' The raw object is returned. Its type depends on the registry value kind, for example
            ' Integer for DWORD or String() for REG_MULTI_SZ.
            GetRegValue32 = GetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pbolThrowException)

        End Function

        ''' <summary>
        ''' Reads a Registry value
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>Registry value, if successful. Nothing if an error occured or value does not exists.</returns>
        ''' <remarks>Reading on 64-Bit-Systems is done from the 64-Bit-View. On 32-Bit-Systems this paramter has no effect.</remarks>
        Public Shared Function GetRegValue64(ByVal penuRegHive As RegistryHive, _
                                             ByVal pstrSubKey As String, _
                                             ByVal pstrValueName As String, _
                                             Optional ByVal pbolThrowException As Boolean = False) As Object

            GetRegValue64 = GetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pbolThrowException)

        End Function


        ''' <summary>
        ''' Reads a Registry value
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="penuRegView">Registry view (specifies the part of the Registry 
        '''      to be accesed on 64-bit based systems). On 32-bit based systems the
        '''      paramater has no effect. Reading on 64-Bit-Systems with RegistryView.Default 
        '''      tryes to read from the 64- and from the 32-Bit-View. Use RegistryView.Registry32
        '''      or RegistryView.Registry64 to specify the View to be read. </param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        ''' <returns>Registry value, if successful. Nothing if an error occured or value does not exists.</returns>
        Private Shared Function GetRegValue(ByVal penuRegHive As RegistryHive, _
                                              ByVal penuRegView As RegistryView, _
                                              ByVal pstrSubKey As String, _
                                              ByVal pstrValueName As String, _
                                              ByVal pbolThrowException As Boolean) As Object

            ' This stays Nothing when the key or the value is missing, or when an error is
            ' swallowed.
            GetRegValue = Nothing

            Try
                ' OpenBaseKey opens a new base key with a specified RegistryView instance.
                Using objRegRootKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

                    ' Open the sub key read-only to get the value
                    Using objSubKey As RegistryKey = objRegRootKey.OpenSubKey(pstrSubKey)

                        ' OpenSubKey returns Nothing for a missing key. Exit Try still leaves
                        ' through both Using blocks, so the keys are disposed and the result stays
                        ' Nothing.
                        If IsNothing(objSubKey) Then Exit Try

                        ' GetValue returns Nothing for a missing value name. An empty name reads
                        ' the key's default value, and REG_EXPAND_SZ values come back with
                        ' environment variables expanded.
                        Dim objTemp = objSubKey.GetValue(pstrValueName)

                        If Not IsNothing(objTemp) Then
                            GetRegValue = objTemp
                        End If

                        objSubKey.Close()
                    End Using

                    objRegRootKey.Close()
                End Using
            Catch ex As Exception
                If pbolThrowException = True Then Throw
            End Try

        End Function

        ''' <summary>
        ''' Sets a Registry-Value
        ''' The value is stored at the 32-Bit path.
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pValue">Value </param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Public Shared Sub SetRegValue32(ByVal penuRegHive As RegistryHive, _
                                      ByVal pstrSubKey As String, _
                                      ByVal pstrValueName As String, _
                                      ByVal pValue As Object, _
                                      Optional ByVal pbolThrowException As Boolean = False)

            ' CreateSubKey below creates the key if needed, so writing does not require the key to
            ' exist.
            SetRegValue(penuRegHive, RegistryView.Registry32, pstrSubKey, pstrValueName, pValue, pbolThrowException)

        End Sub

        ''' <summary>
        ''' Sets a Registry-Value
        ''' The value is stored at the 32-Bit path on 32-Bit-Systems and
        ''' at the 64-Bit path on 64-Bit-Systems.
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pValue">Value </param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Public Shared Sub SetRegValue64(ByVal penuRegHive As RegistryHive, _
                                      ByVal pstrSubKey As String, _
                                      ByVal pstrValueName As String, _
                                      ByVal pValue As Object, _
                                      Optional ByVal pbolThrowException As Boolean = False)

            ' On a 32-bit operating system, this writes to the same place as SetRegValue32.
            SetRegValue(penuRegHive, RegistryView.Registry64, pstrSubKey, pstrValueName, pValue, pbolThrowException)

        End Sub

        ''' <summary>
        ''' Sets a Registry-Value
        ''' </summary>
        ''' <param name="penuRegHive">Registry root node</param>
        ''' <param name="penuRegView">Registry view (specifies the part of the Registry 
        '''      to be accesed on 64-bit based systems). On 32-bit based systems the
        '''      paramater has no effect. 
        '''      Writing on 64-Bit-Systems with RegistryView.Default 
        '''      writes to the 64-Bit-View</param>
        ''' <param name="pstrSubKey">Registry Sub Key</param>
        ''' <param name="pstrValueName">Value Name</param>
        ''' <param name="pValue">Value </param>
        ''' <param name="pbolThrowException">If True it throws an exception if anything goes weong, otherwise it stays silent. </param>
        Private Shared Sub SetRegValue(ByVal penuRegHive As RegistryHive, _
                                      ByVal penuRegView As RegistryView, _
                                      ByVal pstrSubKey As String, _
                                      ByVal pstrValueName As String, _
                                      ByVal pValue As Object, _
                                      ByVal pbolThrowException As Boolean)

            ' CreateSubKey opens the key for writing and creates every missing key along the path.
            ' SetValue below picks the value kind from the .NET type: Integer becomes DWORD,
            ' String becomes REG_SZ, String() becomes REG_MULTI_SZ and Byte() becomes REG_BINARY.
            Try
                ' OpenBaseKey opens a new base key with a specified RegistryView instance.
                Using RegRootKey As RegistryKey = RegistryKey.OpenBaseKey(penuRegHive, penuRegView)

                    ' Use CreateSubKey to create a subkey for write access
                    ' use OpenSubkey for Read access
                    Using RegSubKey As RegistryKey = RegRootKey.CreateSubKey(pstrSubKey)
                        ' A Nothing key is turned into an exception so that it follows the same
                        ' rethrow-or-swallow rule as every other error.
                        If IsNothing(RegSubKey) Then
                            Throw New Exception("Registry-Key '" & pstrSubKey & "' konnte nicht erstellt werden.")
                        End If

                        ' Sets the specified name/value pair.
                        RegSubKey.SetValue(pstrValueName, pValue)
                        RegSubKey.Close()
                    End Using

                    RegRootKey.Close()
                End Using

            Catch ex As Exception
                ' Throw without an argument keeps the original exception, including the message
                ' created above.
                If pbolThrowException = True Then Throw
            End Try

        End Sub


    End Class
End Namespace
