' Stores settings for a phone line and call, and looks up device names from ttDLL by index. It
' also wraps RegistryHelper to read and write string values under the current-user hive, and
' normalizes phone numbers by removing separator characters. The public fields hold no logic;
' callers set and read them directly.
Imports Common.Classes

Public Class AnrufInfoClass

    Private mPhoneLineName As String
    Private mPhonelineNumber As Integer
    Private mAnruferNummer As String
    Private mTimerClose As Integer
    Private mAutoClose As Boolean
    Private mCallState As String
    Private mAmtskennziffer As String

    Public LineCount As Integer
    Public Calls As Long
    Public strRet As String
    Public Bezeichnung As String
    Public AllLines() As String

    ''' <summary>
    ''' Default indexed property, so instance(i) calls it. Each read asks ttDLL.getDeviceName for
    ''' index i, converts the returned pointer with getStrFromPtr and overwrites the backing field,
    ''' so a value stored through the setter is not what the next read returns.
    ''' </summary>
    Default Public Property PhoneLineName(pCounter As Integer) As String
        Get
            mPhoneLineName = ttDLL.getStrFromPtr(ttDLL.getDeviceName(pCounter))
            Return mPhoneLineName
        End Get
        Set(value As String)
            mPhoneLineName = value
        End Set
    End Property

    Public Property PhoneLineNumber As Integer
        Get
            Return mPhonelineNumber
        End Get
        Set(value As Integer)
            mPhonelineNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Performs the same ttDLL device-name lookup as PhoneLineName for the given index and caches
    ''' the result in its own field.
    ''' </summary>
    Public ReadOnly Property AnruferNummer(pCounter As Integer) As String
        Get
            mAnruferNummer = ttDLL.getStrFromPtr(ttDLL.getDeviceName(pCounter))
            Return mAnruferNummer
        End Get
    End Property

    Public Property TimerClose As Integer
        Get
            Return mTimerClose
        End Get
        Set(value As Integer)
            mTimerClose = value
        End Set
    End Property

    Public Property AutoClose As Boolean
        Get
            Return mAutoClose
        End Get
        Set(value As Boolean)
            mAutoClose = value
        End Set
    End Property

    Public Property CallState As String
        Get
            Return mCallState
        End Get
        Set(value As String)
            mCallState = value
        End Set
    End Property

    Public Property AmtsKennziffer As String
        Get
            Return mAmtskennziffer
        End Get
        Set(value As String)
            mAmtskennziffer = value
        End Set
    End Property

    Public Function RegistryLesenCU(RegKeyString As String, RegKeyValueName As String) As String
        ' The local strRet hides the public field of the same name, which stays untouched. Null
        ' and empty results both come back as String.Empty.
        Dim strRet As String = Common.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.CurrentUser, RegKeyString, RegKeyValueName, False)
        If String.IsNullOrEmpty(strRet) Then
            Return String.Empty
        Else
            Return strRet
        End If
    End Function


    Public Function RegistrySchreibenCU(RegSubKey As String, RegkeyString As String, Regvalue As String) As Boolean
        ' Any exception from the helper is caught and reported only as False.
        Try
            Common.Classes.RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.CurrentUser, RegSubKey, RegkeyString, Regvalue, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function ReplaceCharFromTelnr(pTelNr As String) As String
        ' Removes spaces, parentheses, hyphens and slashes and keeps every other character, such
        ' as '+': "(0711) 123-45/6" becomes "0711123456". A Nothing argument throws on the first
        ' Replace.
        pTelNr = pTelNr.Replace(" ", "")
        pTelNr = pTelNr.Replace("(", "")
        pTelNr = pTelNr.Replace(")", "")
        pTelNr = pTelNr.Replace("-", "")
        pTelNr = pTelNr.Replace("/", "")
        Return pTelNr
    End Function

End Class
