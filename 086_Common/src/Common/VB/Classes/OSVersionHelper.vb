Imports System.Runtime.InteropServices


Namespace Common.VB.Classes
    ''' <summary>
    ''' Reads Windows version data through kernel32 calls.
    ''' </summary>
    Friend Class OSVersionHelper

        Private Const VER_NT_SERVER As Int32 = 3
        Private Const VER_NT_WORKSTATION As Int32 = 1
        Private Const VER_PLATFORM_WIN32s As Int16 = 0
        Private Const VER_PLATFORM_WIN32_NT As Int16 = 2
        Private Const VER_PLATFORM_WIN32_WINDOWS As Int16 = 1
        Private Const VER_SUITE_DATACENTER As Int32 = 128
        Private Const VER_SUITE_ENTERPRISE As Int32 = 2
        Private Const VER_SUITE_PERSONAL As Int32 = 512


        ''' <summary>
        ''' Field order and sizes must match the native OSVERSIONINFOEX. GetVersionEx tells the
        ''' extended layout from the short one by dwOSVersionInfoSize.
        ''' </summary>
        Public Structure OSVERSIONINFOEX

            Public dwOSVersionInfoSize As Int32
            Public dwMajorVersion As Int32
            Public dwMinorVersion As Int32
            Public dwBuildNumber As Int32
            Public dwPlatformId As Int32

            ''' <summary>
            ''' Fixed at 128 characters. With the ANSI entry point these marshal as 128 bytes,
            ''' padded with null characters.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, sizeconst:=128)> _
            Public szCSDVersion As String

            Public wServicePackMajor As Int16
            Public wServicePackMinor As Int16
            Public wSuiteMask As Int16
            Public wProductType As Byte
            Public wReserved As Byte

        End Structure


        <System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", CallingConvention:=CallingConvention.StdCall, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="FreeLibrary", ExactSpelling:=True, SetLastError:=True)> _
        Private Shared Function FreeLibrary(ByVal hLibModule As Integer) As Integer
        End Function


        <System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", CallingConvention:=CallingConvention.StdCall, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="GetCurrentProcess", ExactSpelling:=True, SetLastError:=True)> _
        Private Shared Function GetCurrentProcess() As Integer
        End Function


        <System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", CallingConvention:=CallingConvention.StdCall, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="GetProcAddress", ExactSpelling:=True, SetLastError:=True)> _
        Private Shared Function GetProcAddress(ByVal hModule As Integer, <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpProcName As String) As Integer
        End Function


        <System.Runtime.InteropServices.DllImportAttribute("kernel32", CallingConvention:=CallingConvention.StdCall, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="GetVersionExA", ExactSpelling:=True, SetLastError:=True)> _
        Private Shared Function GetVersionEx(ByRef lpVersionInformation As OSVERSIONINFOEX) As Integer
        End Function


        <System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", CallingConvention:=CallingConvention.StdCall, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="IsWow64Process", ExactSpelling:=True, SetLastError:=True)> _
        Private Shared Function IsWow64Process(ByVal hProcess As Integer, ByRef Wow64Process As Integer) As Integer

        End Function


        <System.Runtime.InteropServices.DllImportAttribute("kernel32.dll", CallingConvention:=CallingConvention.StdCall, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, EntryPoint:="LoadLibraryA", ExactSpelling:=True, SetLastError:=True)> _
        Private Shared Function LoadLibrary(<System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpLibFileName As String) As Integer
        End Function


        Public Shared Function GetWindowsMajorVersion() As Int32

            Dim lngReturnValue As Integer ' Return code
            Dim pudtVersionInfoEx As OSVERSIONINFOEX

            pudtVersionInfoEx = New OSVERSIONINFOEX()

            ' Any exception continues at the next statement, so a failed call leaves the return
            ' code 0 and the method returns 0. VB forbids a Try block in the same method as On
            ' Error.
            On Error Resume Next

            ' Must be set before the call; with a wrong size GetVersionEx fails and returns 0.
            pudtVersionInfoEx.dwOSVersionInfoSize = Marshal.SizeOf(GetType(OSVERSIONINFOEX))

            '   Get the Windows version.
            lngReturnValue = GetVersionEx(pudtVersionInfoEx)
            '   Check the return code.
            If lngReturnValue = 0 Then Return 0

            Return pudtVersionInfoEx.dwMajorVersion

        End Function


        ''' <summary>
        ''' I could not find a complete list of windows versions as a reference 
        ''' when developing this method I first thought it was going to be simple... 
        ''' eg. Windows 7 = version 7 or maybe even the build number as a variable (6.1.7100.0) 
        ''' I guess that'd be too easy so instead here Windows 7 = version 6 subversion 1. 
        ''' Alternatively, you can develop your code to check one specific version of the OS. 
        ''' Information about OS versions can be found here: http://msdn.microsoft.com/library/default.asp?url=/library/en-us/sysinfo/base/osversioninfo_str.asp
        ''' 
        ''' Windows NT 4.0                       Version 4.0
        ''' Windows 2000                         Version 5.0
        ''' Windows XP                           Version 5.1
        ''' Windows Server 2003                  Version 5.2
        ''' Windows Vista                        Version 6.0 
        ''' Windows Server 2008                  Version 6.0
        ''' Windows 7                            Version 6.1
        ''' Windows Server 2008 R2               Version 6.1 
        ''' Windows 8                            Version 6.2
        ''' Windows Server 2012                  Version 6.2
        ''' Windows 8.1                          Version 6.3
        ''' 
        ''' </summary>
        ''' <returns>A string containing the name and version number of the Windows OS</returns>
        Public Shared Function GetWindowsVersion() As String

            ' Returns "" when GetVersionEx fails. Otherwise the name is followed by " (Build n) "
            ' and the service-pack text.
            Dim lngReturnValue As Integer ' Return code
            Dim pudtVersionInfoEx As OSVERSIONINFOEX
            Dim retVersion As String

            pudtVersionInfoEx = New OSVERSIONINFOEX()
            retVersion = ""

            On Error Resume Next

            pudtVersionInfoEx.dwOSVersionInfoSize = Marshal.SizeOf(GetType(OSVERSIONINFOEX))

            '   Get the Windows version.
            lngReturnValue = GetVersionEx(pudtVersionInfoEx)
            '   Check the return code.
            If lngReturnValue = 0 Then Return retVersion 'Error in GetVersionEx call. 

            Select Case pudtVersionInfoEx.dwPlatformId

                Case VER_PLATFORM_WIN32_NT 'NT or XP  
                    Select Case pudtVersionInfoEx.dwMajorVersion
                        Case 3
                            retVersion = "Windows NT 3." & pudtVersionInfoEx.dwMinorVersion

                        Case 4
                            ' Workstation and Server are told apart only from service pack 6 on.
                            ' That number is read from the last character of the service-pack
                            ' text, so only a single digit is seen.
                            If CType(Right(Trim(pudtVersionInfoEx.szCSDVersion), 1), Short) >= 6 Then
                                If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                    retVersion = "Windows NT 4.0 Workstation"
                                Else
                                    retVersion = "Windows NT 4.0 Server"
                                End If
                            Else
                                retVersion = "Windows NT 4.0"

                            End If
                        Case 5

                            Select Case pudtVersionInfoEx.dwMinorVersion
                                Case 0 'Windows 2000
                                    If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                        retVersion = "Windows 2000 Professional"
                                    ElseIf (pudtVersionInfoEx.wSuiteMask And VER_SUITE_DATACENTER) = VER_SUITE_DATACENTER Then
                                        retVersion = "Windows 2000 Datacenter Server"
                                    ElseIf (pudtVersionInfoEx.wSuiteMask And VER_SUITE_ENTERPRISE) = VER_SUITE_ENTERPRISE Then
                                        retVersion = "Windows 2000 Advanced Server"
                                    Else
                                        retVersion = "Windows 2000 Server"
                                    End If
                                Case 1 'Windows XP 
                                    If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                        If (pudtVersionInfoEx.wSuiteMask And VER_SUITE_PERSONAL) = VER_SUITE_PERSONAL Then
                                            retVersion = "Windows XP Home Edition"
                                        Else
                                            retVersion = "Windows XP Professional"
                                        End If
                                    Else
                                        'Unknown new version!
                                        retVersion = "Neue, unbekannte Windows-Version"
                                    End If
                                Case 2 'Windows XP 64bit or Windows Server 2003 
                                    If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                        retVersion = "Windows XP 64bit"
                                    Else
                                        retVersion = "Windows Server 2003"
                                    End If
                                Case Else
                                    'Unknown new NT version!
                                    retVersion = "Neue, unbekannte Windows-Version"
                            End Select

                        Case 6 'Windows Vista, Windows Server 2008, Windows 7, Windows Server 2008 R2, Windows 8, or Windows Server 2012

                            ' There is no Case for minor 4 or above, so the name stays "" and only
                            ' the build and service-pack text are returned.
                            Select Case pudtVersionInfoEx.dwMinorVersion
                                Case 0 ' Vista
                                    If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                        retVersion = "Windows Vista"
                                    Else
                                        retVersion = "Windows Server 2008"
                                    End If
                                Case 1 ' Windows 7
                                    If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                        retVersion = "Windows 7"
                                    Else
                                        retVersion = "Windows Server 2008 R2"
                                    End If
                                Case 2 ' Windows 8
                                    If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                        retVersion = "Windows 8"
                                    Else
                                        retVersion = "Windows Server 2012"
                                    End If
                                Case 3 ' Windows 8.1
                                    If pudtVersionInfoEx.wProductType = VER_NT_WORKSTATION Then
                                        retVersion = "Windows 8.1"
                                    Else
                                        retVersion = "Windows Server 2012 R2"
                                    End If
                            End Select

                        ' Every major version other than 3 to 6 lands here.
                        Case Else
                            retVersion = "Unbekannte Version"
                    End Select

                Case Else
                    retVersion = "Unbekannte Version"
            End Select

            retVersion &= " (Build " & pudtVersionInfoEx.dwBuildNumber & ") "
            ' Strips the null padding of the fixed buffer.
            retVersion &= pudtVersionInfoEx.szCSDVersion.Replace(vbNullChar, "")

            Return retVersion

        End Function

        ''' <summary>
        ''' True when this is a 64-bit process, or when IsWow64Process reports this process running
        ''' under WOW64, that is a 32-bit process on 64-bit Windows. Otherwise False when the export
        ''' is missing or the call fails.
        ''' </summary>
        Public Shared Function Is64BitOS() As Boolean

            Dim bolIs64BitOperatingSystem As Boolean = False

            ' A 64-bit process can only run on 64-bit Windows.
            If IntPtr.Size = 8 Then Return True

            'MSDN:   
            'The IsWow64Process function is not necessarily present in all versions of Windows. 
            'Therefore, you must explicitly load this function using the LoadLibrary and GetProcAddress functions.

            Dim Wow64Process As Integer
            Dim [lib] As Integer = LoadLibrary("kernel32.dll")
            ' A zero address means kernel32 lacks the export, so the call below is skipped and
            ' False is returned.
            If Not GetProcAddress([lib], "IsWow64Process") = Nothing Then
                ' Any non-zero Integer converts to True, both for the return code and for the
                ' WOW64 flag.
                If IsWow64Process(GetCurrentProcess, Wow64Process) Then
                    bolIs64BitOperatingSystem = Wow64Process
                End If
            End If
            ' Releases the reference LoadLibrary added. Runs whether or not the export was found.
            FreeLibrary([lib])

            Return bolIs64BitOperatingSystem

        End Function

        ''' <summary>
        ''' True for versions 6.0 and 6.1 on the NT platform; False otherwise or when GetVersionEx
        ''' fails. Unlike the other readers here there is no On Error, so an exception from the call
        ''' reaches the caller.
        ''' </summary>
        Public Shared Function IsWindowsVista() As Boolean

            'Major / Minor: Version
            '5 / 0: Windows 2000 
            '5 / 1: XP 
            '5 / 2: Server 2003 
            '6 / 0: Windows Vista, Server 2008 
            '6 / 1: Windows 7, Server 2008 R2 
            '6 / 2: Windows 8, Server 2012 
            '6 / 3: Windows 8.1, Server 2012 R2 

            Dim lngRes As Integer
            Dim udtVersion As OSVERSIONINFOEX
            Dim retIsVista As Boolean = False

            udtVersion = New OSVERSIONINFOEX()
            udtVersion.dwOSVersionInfoSize = Marshal.SizeOf(GetType(OSVERSIONINFOEX))
            lngRes = GetVersionEx(udtVersion)

            If lngRes Then

                If udtVersion.dwPlatformId = VER_PLATFORM_WIN32_NT AndAlso udtVersion.dwMajorVersion = 6 Then
                    Select Case udtVersion.dwMinorVersion
                        Case 0, 1
                            retIsVista = True
                    End Select
                End If

            End If

            Return retIsVista

        End Function


    End Class
End Namespace
