''' <summary>
''' Declares the managed entry points into a native telephony library, the numeric constants
''' exchanged with it, and two helpers: one reads native strings and one appends log lines to a
''' TextBox. Requests go out through the Declare functions as plain Integer device ids, address ids
''' and call handles. Events come back through CallBackProcDelegate, whose CMessage is compared with
''' the MSG_ and PHONE_MSG_ codes and whose three CstrPtr arguments are Integer addresses of the
''' kind getStrFromPtr reads through the kernel32 lstrlenA and lstrcpyA declarations. Shared module
''' state is the CallBack, openedLine and Counter fields plus the Static counter inside AddText.
''' Most constant groups are bit flags tested with And, while the message, VALUE_, ACDTSP_,
''' button-function and error codes are enumerated values compared with =.
''' </summary>
Module ttDLL

    ''' <summary>
    ''' This is the only declaration that takes the managed callback as a typed delegate; the
    ''' marshaller turns it into a native function pointer. LineCount is ByRef, so the library
    ''' writes a 32-bit count back into the caller's variable. SN, Key and CAppName go out as ANSI
    ''' strings, which is the default for a Declare that has no Ansi, Unicode or Auto modifier. As
    ''' with every Declare here, the DLL and its entry point are resolved on the first call, so a
    ''' missing file or export shows up only then, as DllNotFoundException or
    ''' EntryPointNotFoundException.
    ''' </summary>
    Public Declare Function TapiLineInitEx Lib "topTapi3.dll" (ByVal SN As String, ByVal Key As String, ByVal funcPtr As CallBackProcDelegate, ByRef LineCount As Integer, ByVal CAppName As String, ByVal CinitParam As Integer, ByVal CParam As Integer) As Integer
    ''' <summary>
    ''' A delegate handed to native code gives the library no hold on the managed object. If nothing
    ''' managed still references it, the garbage collector can reclaim it while the library keeps
    ''' calling the pointer. Keeping the delegate passed to TapiLineInitEx (or the one behind the
    ''' address given to setCallBackProc) in this module-level field, for as long as the library may
    ''' invoke it, prevents that.
    ''' </summary>
    Public CallBack As CallBackProcDelegate
    ''' <summary>
    ''' Opens one device chosen by CDeviceId. CCallPrivilege takes LINECALLPRIVILEGE_ values and
    ''' CFlags takes FL_ bits such as FL_STANDARD. CMediaMode takes LINEMEDIAMODE_ bits, which Or
    ''' together, e.g. LINEMEDIAMODE_INTERACTIVEVOICE Or LINEMEDIAMODE_DATAMODEM gives &amp;H4 Or
    ''' &amp;H10 = &amp;H14. A failure comes back only as the Integer result; the Declare raises no
    ''' exception for a failure code, so the caller has to inspect it.
    ''' </summary>
    Public Declare Function TapiLineOpen Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CMediaMode As Integer, ByVal CCallPrivilege As Integer, ByVal CFlags As Integer, ByVal CInfo As String) As Integer

    ''' <summary>
    ''' Takes the same mode, privilege, flag and info arguments as TapiLineOpen but no CDeviceId.
    ''' Because it is declared as a Sub, the caller receives no status code from this call at all.
    ''' </summary>
    Public Declare Sub TapiLineOpenAll Lib "topTapi3.dll" (ByVal CMediaMode As Integer, ByVal CCallPrivilege As Integer, ByVal CFlags As Integer, ByVal CInfo As String)


    ''' <summary>
    ''' CNumber is sent as an ANSI string. CMediaMode, CBearerMode and CAddressMode take the
    ''' LINEMEDIAMODE_, LINEBEARERMODE_ and LINEADDRESSMODE_ constants. CCallHandle is passed ByVal,
    ''' so the library cannot hand a new handle back through this argument.
    ''' </summary>
    Public Declare Function TapiLineDial Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumber As String, ByVal CAddressId As Integer, ByVal CCallHandle As Integer, ByVal CMediaMode As Integer, ByVal CBearerMode As Integer, ByVal CAddressMode As Integer, ByVal CInfo As String) As Integer

    ''' <summary>
    ''' Takes no arguments, so it is not tied to any one device. It does not clear the CallBack or
    ''' openedLine fields; code that reuses them after shutdown must reset them itself.
    ''' </summary>
    Public Declare Function TapiLineShutDown Lib "topTapi3.dll" () As Integer

    ''' <summary>
    ''' Returns an Integer even though the result describes a name, as do getProviderInfo,
    ''' getSwitchInfo and getAddress. Where such an Integer is the address of a null-terminated ANSI
    ''' string, getStrFromPtr is the reader for it.
    ''' </summary>
    Public Declare Function getDeviceName Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getProviderInfo Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer

    Public Declare Function getSwitchInfo Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function TapiLineClose Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    ''' <summary>
    ''' TapiLineDeallocCall, TapiLineDrop and TapiLineAnswer each identify the call by the pair
    ''' CDeviceId and CCallHandle, both passed by value.
    ''' </summary>
    Public Declare Function TapiLineDeallocCall Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineDrop Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineAnswer Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' These capability and state queries take an address id, while getActiveCallFeatures below
    ''' takes a call handle. Both are plain Integers, so passing one where the other is expected
    ''' compiles without any warning.
    ''' </summary>
    Public Declare Function getCallStates Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function getCallFeatures Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    ''' <summary>
    ''' The result is a second feature word whose bits are the LINECALLFEATURE2_ constants, not
    ''' LINECALLFEATURE_. The two sets reuse the same low bits: &amp;H8 is
    ''' LINECALLFEATURE_BLINDTRANSFER in one word and LINECALLFEATURE2_COMPLCALLBACK in the other.
    ''' Each word must therefore be tested only against its own constants.
    ''' </summary>
    Public Declare Function getCallFeatures2 Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function getActiveCallFeatures Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function getDisconnectModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    ''' <summary>
    ''' CDigitMode takes the LINEDIGITMODE_ values, which are declared As Short further down. A
    ''' Short widens to this Integer parameter implicitly, with no cast needed.
    ''' </summary>
    Public Declare Function TapiLineMonitorDigits Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CDigitMode As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineGenerateDigits Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CDigits As String, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineRedirect Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumber As String, ByVal CCallHandle As Integer) As Integer
    Public Declare Function getMediaModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getAddressModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getBusyModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    ''' <summary>
    ''' Takes no device id. getTapiVersion, further down, is the per-device variant.
    ''' </summary>
    Public Declare Function getVersion Lib "topTapi3.dll" () As Integer
    Public Declare Function TapiLineHold Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineUnhold Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' The directed form takes the park id as text, sent ANSI. The nondirected form on the next
    ''' line receives its id as an Integer through ByRef instead.
    ''' </summary>
    Public Declare Function TapiLineParkDIRECTED Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CParkId As String, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' CParkId is ByRef, so the caller's Integer variable is overwritten by the library.
    ''' TapiLineUnPark takes its park id as a String, so this Integer must be converted to text
    ''' before it can be passed there.
    ''' </summary>
    Public Declare Function TapiLineParkNONDIRECTED Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CParkId As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineUnPark Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CParkId As String) As Integer
    Public Declare Function TapiLineBlindTransfer Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumber As String, ByVal CCallHandle As Integer) As Integer
    Public Declare Function getCallInfoStates Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function getTapiVersion Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getNumAddresses Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getAddress Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function TapiLineConfigDialog Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function TapiLineTranslateDialog Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    ''' <summary>
    ''' TAddress is ByRef and is written by the library. CNumber, the input, goes out as an ANSI
    ''' string.
    ''' </summary>
    Public Declare Function TapiLineTranslateAddress Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumber As String, ByRef TAddress As Integer) As Integer
    Public Declare Function TapiLineSetupTransferEx Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CTargetAddress As String, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' CTransMode takes LINETRANSFERMODE_TRANSFER (&amp;H1) or LINETRANSFERMODE_CONFERENCE
    ''' (&amp;H2). The call is identified by CCallHandle together with CDeviceId, as in the other
    ''' per-call declarations.
    ''' </summary>
    Public Declare Function TapiLineCompleteTransfer Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CTransMode As Integer, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' Argument order matters: the active call's handle comes before the held call's handle.
    ''' Swapping them compiles unnoticed because both are Integers.
    ''' </summary>
    Public Declare Function TapiLineSwapHold Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CActiveCallHandle As Integer, ByVal CHeldCallHandle As Integer) As Integer
    Public Declare Function TapiLineSetCallPrivilege Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer, ByVal CCallPrivilege As Integer) As Integer
    Public Declare Function TapiDevSpecificFeature Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CFeature As Integer, ByVal CParam As Integer) As Integer
    ''' <summary>
    ''' Unlike TapiLineInitEx, this takes the callback as a raw Integer address rather than a
    ''' delegate. A managed delegate therefore has to be converted to a function address first. The
    ''' delegate behind that address must still be kept referenced, for example in CallBack, or the
    ''' address can stop being valid.
    ''' </summary>
    Public Declare Function setCallBackProc Lib "topTapi3.dll" (ByVal FuncPtr As Integer) As Integer
    Public Declare Function getNewCalls Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function TapiLineSetAppSpecific Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAppSpecific As Integer) As Integer
    ''' <summary>
    ''' CInfoType selects which kind of information is requested, and CInfo is ByRef, so the result
    ''' arrives in the caller's variable rather than in the return value.
    ''' </summary>
    Public Declare Function getCallRelevantInfos Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer, ByVal CInfoType As Integer, ByRef CInfo As Integer) As Integer
    ''' <summary>
    ''' The FL_CB_ constants further down carry debug-mode comments, which matches DMode here. DFile
    ''' is sent as an ANSI string.
    ''' </summary>
    Public Declare Function setDebugMode Lib "topTapi3.dll" (ByVal DMode As Integer, ByVal DFile As String) As Integer
    Public Declare Function getPermanentLineId Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getBearerModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getParkModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function getDialToneModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function getCallCompletionModes Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer) As Integer
    Public Declare Function getWavePlayDevId Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getWaveRecDevId Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    ''' <summary>
    ''' Takes only a device and a number. It has none of TapiLineDial's address id, call handle or
    ''' media, bearer and address modes.
    ''' </summary>
    Public Declare Function HPT_dial Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumber As String) As Integer

    Public Declare Function getAdvancedFeatures Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByVal CFeatures As Integer, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' CTerminationDigits is an ANSI string of digits. CNumDigits, CFirstDigitTimeOut and
    ''' CInterDigitTimeOut are plain Integers; their units are set by the library.
    ''' </summary>
    Public Declare Function TapiLineGatherDigits Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumDigits As Integer, ByVal CTerminationDigits As String, ByVal CFirstDigitTimeOut As Integer, ByVal CInterDigitTimeOut As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineSetMessageIndicator Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CStatus As Integer) As Integer

    Public Declare Function TapiLinePickup Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByVal CDestAddress As String, ByVal CGroup As String) As Integer
    ''' <summary>
    ''' This is the reverse direction of getDeviceName: a name goes in as an ANSI string and an
    ''' Integer device id comes back.
    ''' </summary>
    Public Declare Function getDeviceIdFromName Lib "topTapi3.dll" (ByVal CDeviceName As String) As Integer
    Public Declare Function TapiLineCompleteCall Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCompletionMode As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiPhoneSetVolume Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CHookSwitchDev As Integer, ByVal CVolume As Integer) As Integer
    Public Declare Function TapiPhoneSetHookSwitch Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CHookSwitchDev As Integer, ByVal CHookSwitchMode As Integer) As Integer
    Public Declare Function TapiPhoneSetLamp Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal ClampId As Integer, ByVal CLampMode As Integer) As Integer
    Public Declare Function TapiPhoneSetDisplay Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CRow As Integer, ByVal CColoumn As Integer, ByVal CText As String) As Integer
    Public Declare Function TapiPhoneSetRing Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CRingMode As Integer, ByVal CRingVolume As Integer) As Integer
    ''' <summary>
    ''' CLampMode is ByRef and receives a PHONELAMPMODE_ value. The return value is separate from
    ''' that output.
    ''' </summary>
    Public Declare Function getPhoneLamp Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal ClampId As Integer, ByRef CLampMode As Integer) As Integer
    Public Declare Function getPhoneDisplay Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CDisplay As Integer) As Integer
    Public Declare Function getPhoneButtonInfo Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CButton As Integer) As Integer
    Public Declare Function getPhoneHookSwitch Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CHookSwitchDev As Integer, ByRef CHookSwitchMode As Integer) As Integer
    Public Declare Function TapiLineAccept Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' CCType takes one of the VALUE_ codes and CValue takes a value of that kind, e.g.
    ''' (VALUE_CALLSTATE, LINECALLSTATE_CONNECTED). The Integer result is what getStrFromPtr can
    ''' read when it is a string address.
    ''' </summary>
    Public Declare Function getStrFromValue Lib "topTapi3.dll" (ByVal CCType As Integer, ByVal CValue As Integer) As Integer
    Public Declare Function getPhoneFeatures Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getPhoneStates Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function TapiLineSetCallData Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallData As String, ByVal CCallHandle As Integer) As Integer
    ''' <summary>
    ''' Returns an Integer, not a Boolean. Under Option Strict On, the result has to be compared
    ''' with a value before it can be used as a condition.
    ''' </summary>
    Public Declare Function isLineOpen Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    ''' <summary>
    ''' CConferenceCall and CAddCall are two call handles on the same device.
    ''' TapiLinePrepareAddToConfernce below takes the conference handle last, after the number to
    ''' dial, so argument positions differ between these related declarations.
    ''' </summary>
    Public Declare Function TapiLineAddToConference Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CConferenceCall As Integer, ByVal CAddCall As Integer) As Integer
    Public Declare Function TapiLineSetupConference Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumberToDial As String, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineRemoveFromConference Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLinePrepareAddToConfernce Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumberToDial As String, ByVal CConferenceCall As Integer) As Integer
    Public Declare Function getConfCalls Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal Index As Integer) As Integer
    ''' <summary>
    ''' CForwardMode takes LINEFORWARDMODE_ bits and CnumRings is a plain count. CDestAddress is the
    ''' only text argument and goes out ANSI.
    ''' </summary>
    Public Declare Function TapiLineForward Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CallAddresses As Integer, ByVal CAddressId As Integer, ByVal CDestAddress As String, ByVal CnumRings As Integer, ByVal CForwardMode As Integer) As Integer
    ''' <summary>
    ''' Both CForwardStatus and CNumEntries are ByRef, so the library writes two results into caller
    ''' variables in addition to the return value.
    ''' </summary>
    Public Declare Function getForwardStatusEx Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByRef CForwardStatus As Integer, ByRef CNumEntries As Integer) As Integer
    Public Declare Function hasPhoneDevice Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function getPhoneVolume Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CHookSwitchDev As Integer, ByRef CVolume As Integer) As Integer
    ''' <summary>
    ''' This has the most arguments of any declaration here: two ANSI strings (CNumber,
    ''' CTransferAddress) and seven Integers. The Integers are passed positionally, so a misplaced
    ''' mode or timeout is not caught at compile time.
    ''' </summary>
    Public Declare Function TapiLinePredictiveDial Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CNumber As String, ByVal CAddressId As Integer, ByVal CTransferAddress As String, ByVal CTransferStates As Integer, ByVal CTimeOut As Integer, ByVal CMediaMode As Integer, ByVal CBearerMode As Integer, ByVal CAddressMode As Integer) As Integer
    Public Declare Function TapiLineMonitorSilence Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer, ByVal CDuration As Integer, ByVal CAppSpecific As Integer) As Integer
    ''' <summary>
    ''' CAppInfo is ByRef and receives a value from the library, separate from the Integer return.
    ''' </summary>
    Public Declare Function getNumHasLineOpen Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CAppInfo As Integer) As Integer
    ''' <summary>
    ''' comHandle is ByRef and is written by the library for the call named by CDeviceId and
    ''' CCallHandle.
    ''' </summary>
    Public Declare Function getComHandle Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer, ByRef comHandle As Integer) As Integer
    Public Declare Function TapiLineMonitorMedia Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineGenerateTone Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CToneMode As Integer, ByVal CDuration As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiLineRegisterRequestRecipient Lib "topTapi3.dll" (ByVal CState As Integer) As Integer
    Public Declare Function TapiLineSetCallTreatment Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CTreatment As Integer, ByVal CCallHandle As Integer) As Integer
    Public Declare Function TapiPhoneSetGain Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CHookSwitchDev As Integer, ByVal CGain As Integer) As Integer
    Public Declare Function getPhoneGain Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CHookSwitchDev As Integer, ByRef CGain As Integer) As Integer
    ''' <summary>
    ''' ACDgetAgentFeatures, ACDgetAgentState, ACDgetAgentStates and ACDgetNextAgentStates all
    ''' return their data through a ByRef Integer. The LINEAGENTFEATURE_ and LINEAGENTSTATE_ bits
    ''' below are the constants with matching names.
    ''' </summary>
    Public Declare Function ACDgetAgentFeatures Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByRef CFeatures As Integer) As Integer
    Public Declare Function ACDsetAgentState Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByVal CAgentState As Integer, ByVal CnextAgentState As Integer) As Integer
    Public Declare Function ACDgetAgentState Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByRef CAgentState As Integer) As Integer
    Public Declare Function ACDgetAgentStates Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByRef CAgentStates As Integer) As Integer
    Public Declare Function ACDgetNextAgentStates Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByRef CNextAgentStates As Integer) As Integer
    ''' <summary>
    ''' ACD_TSP takes one of the ACDTSP_ values, one at a time, since those are sequential codes and
    ''' not bits. CParam3 is the only text argument.
    ''' </summary>
    Public Declare Function ACDAgentInit Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByVal ACD_TSP As Integer, ByVal CParam1 As Integer, ByVal CParam2 As Integer, ByVal CParam3 As String) As Integer
    Public Declare Function ACDgetStatusMessages Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByRef CStatusMessages As Integer) As Integer
    ''' <summary>
    ''' delemiter is sent as an ANSI string. CGroupList is ByRef and receives the result;
    ''' ACDgetActivityList on the next line follows the same pattern.
    ''' </summary>
    Public Declare Function ACDgetAgentGroupList Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByVal delemiter As String, ByRef CGroupList As Integer) As Integer
    Public Declare Function ACDgetActivityList Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CAddressId As Integer, ByVal delemiter As String, ByRef CActivityList As Integer) As Integer
    ''' <summary>
    ''' PNSC_SetCOS and PNSC_GetCOS pair up: the setter takes CCos by value, and the getter writes
    ''' it back through ByRef.
    ''' </summary>
    Public Declare Function PNSC_SetCOS Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CCos As Integer) As Integer
    Public Declare Function PNSC_GetCOS Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CCos As Integer) As Integer
    Public Declare Function PNSC_ButtonPress Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CButtonId As Integer) As Integer
    Public Declare Function PNSC_getGroupType Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CGroupNumber As Integer, ByRef CGroupType As Integer) As Integer
    Public Declare Function PNSC_groupLogin Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CGroupNumber As Integer) As Integer
    Public Declare Function PNSC_groupLogout Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CGroupNumber As Integer) As Integer

    Public Declare Function PNSC_setMessageWaiting Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CTargetAddress As String) As Integer
    Public Declare Function PNSC_clearMessageWaiting Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CTargetAddress As String) As Integer
    ''' <summary>
    ''' CMemberCount is ByRef here and receives a count. PNSC_groupGetMemberList on the next line
    ''' takes a member count by value, and there CGroupType and CGroupNumber are ByRef rather than
    ''' ByVal as they are here.
    ''' </summary>
    Public Declare Function PNSC_GroupGetNumMembers Lib "topTapi3.dll" (ByVal CDeviceID As Integer, ByVal CGroupType As Integer, ByVal CGroupNumber As Integer, ByRef CMemberCount As Integer) As Integer
    Public Declare Function PNSC_groupGetMemberList Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CGroupType As Integer, ByRef CGroupNumber As Integer, ByVal CMemberCount As Integer, ByRef CList As Integer) As Integer
    Public Declare Function PNSC_ExtGetName Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CName As Integer) As Integer
    Public Declare Function PNSC_ExtSetName Lib "topTapi3.dll" (ByVal CDeviceID As Integer, ByVal NewExtName As String) As Integer

    ''' <summary>
    ''' Writes three separate ByRef outputs (CTimeDate, CYear, CsysClock) into caller variables.
    ''' </summary>
    Public Declare Function PNSC_GetSysClock Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CTimeDate As Integer, ByRef CYear As Integer, ByRef CsysClock As Integer) As Integer
    Public Declare Function PNSC_ClearReminder Lib "topTapi3.dll" (ByVal CDeviceID As Integer) As Integer
    ''' <summary>
    ''' Date and time go in as six separate Integers plus CMode, not as a Date value. Validating the
    ''' ranges is left to the library.
    ''' </summary>
    Public Declare Function PNSC_SetReminder Lib "topTapi3.dll" (ByVal CDeviceID As Integer, ByVal CYear As Integer, ByVal CMonth As Integer, ByVal CDay As Integer, ByVal CHour As Integer, ByVal CMinute As Integer, ByVal CSecond As Integer, ByVal CMode As Integer) As Integer
    ''' <summary>
    ''' CTimeDate, CStringTimeDate and CMode are all ByRef. CStringTimeDate is an Integer even
    ''' though its name refers to a string.
    ''' </summary>
    Public Declare Function PNSC_GetReminder Lib "topTapi3.dll" (ByVal CDeviceID As Integer, ByRef CTimeDate As Integer, ByRef CStringTimeDate As Integer, ByRef CMode As Integer) As Integer
    Public Declare Function PNSC_TwoWayRecord Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByVal CVMGroup As String, ByVal CCallHandle As Integer) As Integer
    Public Declare Function PNSC_ToggleCleanUpStatus Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function PNSC_CheckIn Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function PNSC_CheckOut Lib "topTapi3.dll" (ByVal CDeviceId As Integer) As Integer
    Public Declare Function PNSC_getAllSysinfo Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CSysInfo As Integer) As Integer
    Public Declare Function PNSC_getCheckInStatus Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CCheckInStatus As Integer) As Integer
    Public Declare Function PNSC_getCleanUpStatus Lib "topTapi3.dll" (ByVal CDeviceId As Integer, ByRef CCleanUpStatus As Integer) As Integer
    ''' <summary>
    ''' Like setCallBackProc, this takes the callback as an Integer address rather than a delegate.
    ''' PLineCount is ByRef and receives a count, mirroring LineCount in TapiLineInitEx.
    ''' </summary>
    Public Declare Function PHONE_PhoneInit Lib "topTapi3.dll" (ByVal SN As String, ByVal Key As String, ByVal FuncPtr As Integer, ByRef PLineCount As Integer, ByVal PInitParam As Integer) As Integer
    Public Declare Function PHONE_getPhoneDeviceName Lib "topTapi3.dll" (ByVal PDeviceId As Integer) As Integer
    ''' <summary>
    ''' The PHONE_ declarations take a PDeviceId, a separate parameter from the CDeviceId used by
    ''' the line and Tapi-prefixed phone calls above.
    ''' </summary>
    Public Declare Function PHONE_PhoneOpen Lib "topTapi3.dll" (ByVal PDeviceId As Integer, ByVal PPhonePrivilege As Integer) As Integer
    Public Declare Function PHONE_PhoneClose Lib "topTapi3.dll" (ByVal PDeviceId As Integer) As Integer
    Public Declare Function PHONE_PhoneShutDown Lib "topTapi3.dll" () As Integer
    Public Declare Function PHONE_getPhoneFeatures Lib "topTapi3.dll" (ByVal PDeviceId As Integer) As Integer
    Public Declare Function PHONE_getPhoneStates Lib "topTapi3.dll" (ByVal PDeviceId As Integer) As Integer
    Public Declare Function PHONE_PhoneSetDisplay Lib "topTapi3.dll" (ByVal PDeviceId As Integer, ByVal PRow As Integer, ByVal PColumn As Integer, ByVal PText As String) As Integer
    Public Declare Function PHONE_PhoneSetLamp Lib "topTapi3.dll" (ByVal PDeviceId As Integer, ByVal PLampId As Integer, ByVal PLampMode As Integer) As Integer
    Public Declare Function PHONE_PhoneSetHookSwitch Lib "topTapi3.dll" (ByVal PDeviceId As Integer, ByVal PHookSwitchDev As Integer, ByVal PHookSwitchMode As Integer) As Integer
    Public Declare Function PHONE_PhoneSetVolume Lib "topTapi3.dll" (ByVal PDeviceId As Integer, ByVal PHookSwitchDev As Integer, ByVal PVolume As Integer) As Integer

    'declarations pour la lecture des strings
    Public Declare Function lstrcpy Lib "kernel32.dll" Alias "lstrcpyA" (ByVal lpstring1 As String, ByVal lpstring2 As Integer) As Integer
    ''' <summary>
    ''' lstrlenA counts the bytes before the terminating null at the given address, without the null
    ''' itself. getStrFromPtr uses it to size its buffer, and the ANSI alias matches the ANSI
    ''' marshalling of String arguments in these Declares.
    ''' </summary>
    Public Declare Function lstrlen Lib "kernel32.dll" Alias "lstrlenA" (ByVal lpString As Integer) As Integer


    ''' <summary>
    ''' Starts at -1 rather than the Integer default of 0, so an unset value stays distinct from a
    ''' device id of 0.
    ''' </summary>
    Public openedLine As Integer = -1
    'variable utilisée pour compter le nbre d'evenements (lors de debugmode)
    Public Counter As Integer = 0
    ''' <summary>
    ''' Reads the null-terminated ANSI string at StrPointer into a managed String. For example, a
    ''' pointer to "101" gives strLen = 3 and a 4-character buffer, and the loop then copies
    ''' characters 0 to 2 to return "101".
    ''' </summary>
    Function getStrFromPtr(ByVal StrPointer As Integer) As String
        'recuperation des strings
        Dim s As String = ""
        Dim dd As Integer
        Dim strLen As Integer
        Dim oo As String

        ' The length is measured first, because the buffer passed to lstrcpy has to be large
        ' enough before the copy is made.
        strLen = lstrlen(StrPointer)
        ' The buffer holds one extra character for the terminating null that lstrcpy writes. The
        ' loop below never reads that extra slot.
        oo = Space(strLen + 1)
        ' For a zero-length native string the copy is skipped, so no native copy happens when
        ' there is nothing to copy.
        If strLen > 0 Then
            lstrcpy(oo, StrPointer)
        End If

        ' Only the first strLen characters are taken, which drops the null slot. When strLen is 0
        ' the range is 0 To -1, the loop does not run, and the result is "".
        For dd = 0 To strLen - 1
            s = s & Convert.ToChar(oo.Substring(dd, 1))
        Next
        ' Assigning to the function name sets the return value. Since there is no Exit Function
        ' before it, every path returns s.
        getStrFromPtr = s

    End Function

    ''' <summary>
    ''' Appends one numbered, time-stamped entry to a TextBox. Both parameters are ByRef but neither
    ''' is reassigned, so callers see no change to their arguments.
    ''' </summary>
    Public Sub AddText(ByRef ctrl As TextBox, ByRef Data As String)
        ' A Static local keeps its value between calls. There is one counter for the whole module,
        ' so entries written to different TextBoxes share a single numbering.
        Static lineNumber As Integer
        lineNumber += 1
        With ctrl
            ' Format with "000" pads to at least three digits: 7 becomes "007", while 1234 stays
            ' "1234". The two vbCrLf pairs end the line and leave one blank line, so an entry
            ' looks like "003: <time> -> text" followed by an empty line.
            .AppendText(Format(lineNumber, "000") & ": " & CStr(TimeOfDay) & " -> " & Data & vbCrLf & vbCrLf)
        End With
    End Sub


    ''' <summary>
    ''' The parameter list must match exactly what the native library pushes: device id, message
    ''' code, six Integer values and three string addresses. A mismatch in count or type corrupts
    ''' the call. CMessage carries one of the MSG_ or PHONE_MSG_ codes, and CstrPtr1 to CStrPtr3 are
    ''' Integers that getStrFromPtr can read.
    ''' </summary>
    Delegate Sub CallBackProcDelegate(ByVal CDeviceId As Integer, ByVal CMessage As Integer, ByVal CValue1 As Integer, ByVal CValue2 As Integer, ByVal CValue3 As Integer, ByVal CValue4 As Integer, ByVal CValue5 As Integer, ByVal CValue6 As Integer, ByVal CstrPtr1 As Integer, ByVal CstrPtr2 As Integer, ByVal CStrPtr3 As Integer)
    ''' <summary>
    ''' Message codes compared with = against CMessage. MSG_CALLSTATE through MSG_ACD_AGENTSTATUS
    ''' and MSG_CALLDATA have no As clause, so they take the type of their literal, Integer.
    ''' </summary>
    Public Const MSG_CALLSTATE = 1
    Public Const MSG_CALLERID = 2
    Public Const MSG_CALLEDID = 3
    Public Const MSG_CONNECTEDID = 4
    Public Const MSG_REDIRECTIONID = 5
    Public Const MSG_REDIRECTINGID = 6
    Public Const MSG_DIGITMONITORING = 7
    Public Const MSG_CALLREASON = 8
    Public Const MSG_CALLORIGIN = 9
    Public Const MSG_RINGING = 10
    Public Const MSG_LINESOPEN = 11

    ''' <summary>
    ''' The codes run from 1 to 36 with no duplicates, so each value identifies exactly one message.
    ''' </summary>
    Public Const MSG_CHARGEINFO = 12
    Public Const MSG_DIGITGATHERING = 13
    Public Const MSG_NUMCALLS = 14
    Public Const MSG_PHONEBUTTON = 15
    Public Const MSG_PHONERING = 16

    Public Const MSG_PHONEHOOK = 17
    Public Const MSG_PHONELAMP = 18
    Public Const MSG_PHONEDISPLAY = 19
    Public Const MSG_TAPI = 20

    Public Const MSG_LINEDEVSTATE = 21
    Public Const MSG_MESSAGEWAIT = 22
    Public Const MSG_ACD_AGENTSTATUS = 23
    Public Const MSG_CALLDATA = 24

    Public Const MSG_CALLINFODEVSPEC As Integer = 25
    ''' <summary>
    ''' The device-specific codes use the separate range 251 to 255, which stays clear of the 1 to
    ''' 36 range.
    ''' </summary>
    Public Const MSG_DEVICESPECIFIC As Integer = 251
    Public Const MSG_DEVICESPECIFICEX As Integer = 252
    Public Const MSG_DEVICESPECIFIC_FEATURE As Integer = 253   'specific feature change
    Public Const MSG_LINEDEVSTATE_DEVICESPECIFIC As Integer = 254   'line dev status change
    Public Const MSG_LINEADRRSTATE_DEVICESPECIFIC As Integer = 255
    ''' <summary>
    ''' These numbers resume at 26, right after MSG_CALLINFODEVSPEC (25), so the 1 to 36 sequence
    ''' has no gap.
    ''' </summary>
    Public Const MSG_MEDIAMONITORING As Integer = 26
    Public Const MSG_CALLPRIVILEGE As Integer = 27
    Public Const MSG_SILENCEDETECTED As Integer = 28
    Public Const MSG_LINEOPEN As Integer = 29
    Public Const MSG_LINEREQUEST As Integer = 30
    Public Const MSG_LINEFORWARD As Integer = 31

    Public Const MSG_CONFERENCECHANGED As Integer = 32
    'new call recieved
    Public Const MSG_NEWCALL As Integer = 33
    'new device created
    Public Const MSG_LINE_CREATE As Integer = 34
    'device removed
    Public Const MSG_LINE_REMOVE As Integer = 35
    'app specific
    Public Const MSG_APPSPECIFIC As Integer = 36
    'private msgs for stacked released events
    Public Const PHONE_MSG_PHONEBUTTON As Integer = 115
    ''' <summary>
    ''' The five phone codes here are the standard phone messages plus 100: MSG_PHONEBUTTON 15
    ''' becomes 115, and likewise 116 to 119 for ring, hook, lamp and display.
    ''' </summary>
    Public Const PHONE_MSG_PHONERING As Integer = 116
    Public Const PHONE_MSG_PHONEHOOK As Integer = 117
    Public Const PHONE_MSG_PHONELAMP As Integer = 118
    Public Const PHONE_MSG_PHONEDISPLAY As Integer = 119
    Public Const PHONE_MSG_PHONE As Integer = 120

    ''' <summary>
    ''' FL_ values are single bits, apart from FL_NONE at zero and FL_STANDARD, so they combine with
    ''' Or and are tested with And.
    ''' </summary>
    Public Const FL_NONE As Integer = &H0
    Public Const FL_ACCBEFOREALERT As Integer = &H1        'accept call before it rings
    Public Const FL_DROPONDISCONNECT As Integer = &H2        'drop calls when disconnected
    Public Const FL_DROPONBUSY As Integer = &H4        'drop call when busy
    Public Const FL_AUTODEALLOC As Integer = &H8        'automaticly deallocate calls
    Public Const FL_AUTOOWNER As Integer = &H10       'automaticly get ownership of calls
    Public Const FL_PHONEOPEN As Integer = &H20       'open phone devices when line is opened
    ''' <summary>
    ''' &amp;H29 = &amp;H20 + &amp;H8 + &amp;H1, which is FL_PHONEOPEN Or FL_AUTODEALLOC Or
    ''' FL_ACCBEFOREALERT.
    ''' </summary>
    Public Const FL_STANDARD As Integer = &H29       'default ...

    ''' <summary>
    ''' These reuse &amp;H1 and &amp;H2, the same values as FL_ACCBEFOREALERT and
    ''' FL_DROPONDISCONNECT. They cannot share one flags word with the FL_ bits and belong to a
    ''' separate argument.
    ''' </summary>
    Public Const FL_CB_WINDOW As Integer = &H1        'debug via messages (Windows)
    Public Const FL_CB_THREAD As Integer = &H2        'debug via messages (Threads)

    ''' <summary>
    ''' VALUE_ codes are sequential identifiers, &amp;H1 to &amp;H20 and then &amp;H63, not bits.
    ''' Combining them with Or gives another code: VALUE_CALLSTATE Or VALUE_BUSYMODE = 3, which is
    ''' VALUE_ADDRESSMODE.
    ''' </summary>
    Public Const VALUE_CALLSTATE As Integer = &H1
    Public Const VALUE_BUSYMODE As Integer = &H2
    Public Const VALUE_ADDRESSMODE As Integer = &H3
    Public Const VALUE_BEARERMODE As Integer = &H4
    Public Const VALUE_CALLFEATURE As Integer = &H5
    Public Const VALUE_CALLFEATURE2 As Integer = &H6
    Public Const VALUE_CALLREASON As Integer = &H7
    Public Const VALUE_CALLORIGIN As Integer = &H8
    Public Const VALUE_CONNECTEDMODE As Integer = &H9
    Public Const VALUE_DISCONNECTMODE As Integer = &HA
    Public Const VALUE_ADDRESSFEATURE As Integer = &HB
    Public Const VALUE_CALLINFO As Integer = &HC
    Public Const VALUE_DIALTONEMODE As Integer = &HD
    Public Const VALUE_LINEFEATURE As Integer = &HE
    Public Const VALUE_MEDIAMODE As Integer = &HF
    Public Const VALUE_OFFERINGMODE As Integer = &H10
    Public Const VALUE_PARKMODE As Integer = &H11
    Public Const VALUE_AGENTFEATURE As Integer = &H12
    Public Const VALUE_AGENTSTATE As Integer = &H13
    Public Const VALUE_CALLCOMPLETIONMODE As Integer = &H14
    Public Const VALUE_CALLPARTYID As Integer = &H15
    Public Const VALUE_SPECIALINFO As Integer = &H16
    Public Const VALUE_AGENTSTATUS As Integer = &H17
    Public Const VALUE_CALLPRIVILEGE As Integer = &H18
    Public Const VALUE_ADDRESSCAP As Integer = &H19
    Public Const VALUE_PHONEBUTTONSTATE As Integer = &H1A
    Public Const VALUE_PHONEBUTTONMODE As Integer = &H1B
    Public Const VALUE_PHONELAMPMODE As Integer = &H1C
    Public Const VALUE_PHONEFEATURE As Integer = &H1D
    Public Const VALUE_PHONESTATE As Integer = &H1E
    Public Const VALUE_FORWARDMODE As Integer = &H1F

    Public Const VALUE_LINEDEVSTATE As Integer = &H20

    ''' <summary>
    ''' This sits far past the sequential block (&amp;H63 = 99), so new sequential codes can be
    ''' added after &amp;H20 without colliding with it.
    ''' </summary>
    Public Const VALUE_TAPIERROR As Integer = &H63

    ''' <summary>
    ''' Single-bit call states from 1 to &amp;H8000. A state word is tested with And, e.g. (state
    ''' And (LINECALLSTATE_CONNECTED Or LINECALLSTATE_ONHOLD)) &lt;&gt; 0 holds for &amp;H100 or
    ''' &amp;H400. &amp;H8000 is a positive Integer (32768), because an unsuffixed hex literal below
    ''' &amp;H80000000 keeps the sign bit clear.
    ''' </summary>
    Public Const LINECALLSTATE_IDLE As Integer = 1                'Idle
    Public Const LINECALLSTATE_OFFERING As Integer = 2                'Offered
    Public Const LINECALLSTATE_ACCEPTED As Integer = 4                'Accepted
    Public Const LINECALLSTATE_DIALTONE As Integer = 8               'Dial tone, user can dial
    Public Const LINECALLSTATE_DIALING As Integer = 16              'Dialing
    Public Const LINECALLSTATE_RINGBACK As Integer = 32              'Ringback
    Public Const LINECALLSTATE_BUSY As Integer = 64              'Busy
    Public Const LINECALLSTATE_SPECIALINFO As Integer = &H80                'Special information
    Public Const LINECALLSTATE_CONNECTED As Integer = &H100              'Connected
    Public Const LINECALLSTATE_PROCEEDING As Integer = &H200              'Proceeding
    Public Const LINECALLSTATE_ONHOLD As Integer = &H400              'On Hold
    Public Const LINECALLSTATE_CONFERENCED As Integer = &H800              'Conference
    Public Const LINECALLSTATE_ONHOLDPENDCONF As Integer = &H1000          'Hold pending conference
    Public Const LINECALLSTATE_ONHOLDPENDTRANSFER As Integer = &H2000          'Hold pending transfer
    Public Const LINECALLSTATE_DISCONNECTED As Integer = &H4000          'Disconnected
    Public Const LINECALLSTATE_UNKNOWN As Integer = &H8000          'Unknown

    ''' <summary>
    ''' There are 31 flags, one for each bit from &amp;H1 to &amp;H40000000, so all of them are
    ''' positive and none uses the sign bit. A mask such as &amp;H18000 means CALLERID and CALLEDID
    ''' together.
    ''' </summary>
    Public Const LINECALLINFOSTATE_OTHER As Integer = &H1
    Public Const LINECALLINFOSTATE_DEVSPECIFIC As Integer = &H2
    Public Const LINECALLINFOSTATE_BEARERMODE As Integer = &H4
    Public Const LINECALLINFOSTATE_RATE As Integer = &H8
    Public Const LINECALLINFOSTATE_MEDIAMODE As Integer = &H10
    Public Const LINECALLINFOSTATE_APPSPECIFIC As Integer = &H20
    Public Const LINECALLINFOSTATE_CALLID As Integer = &H40
    Public Const LINECALLINFOSTATE_RELATEDCALLID As Integer = &H80
    Public Const LINECALLINFOSTATE_ORIGIN As Integer = &H100
    Public Const LINECALLINFOSTATE_REASON As Integer = &H200
    Public Const LINECALLINFOSTATE_COMPLETIONID As Integer = &H400
    Public Const LINECALLINFOSTATE_NUMOWNERINCR As Integer = &H800
    Public Const LINECALLINFOSTATE_NUMOWNERDECR As Integer = &H1000
    Public Const LINECALLINFOSTATE_NUMMONITORS As Integer = &H2000
    Public Const LINECALLINFOSTATE_TRUNK As Integer = &H4000
    Public Const LINECALLINFOSTATE_CALLERID As Integer = &H8000
    Public Const LINECALLINFOSTATE_CALLEDID As Integer = &H10000
    Public Const LINECALLINFOSTATE_CONNECTEDID As Integer = &H20000
    Public Const LINECALLINFOSTATE_REDIRECTIONID As Integer = &H40000
    Public Const LINECALLINFOSTATE_REDIRECTINGID As Integer = &H80000
    Public Const LINECALLINFOSTATE_DISPLAY As Integer = &H100000
    Public Const LINECALLINFOSTATE_USERUSERINFO As Integer = &H200000
    Public Const LINECALLINFOSTATE_HIGHLEVELCOMP As Integer = &H400000
    Public Const LINECALLINFOSTATE_LOWLEVELCOMP As Integer = &H800000
    Public Const LINECALLINFOSTATE_CHARGINGINFO As Integer = &H1000000
    Public Const LINECALLINFOSTATE_TERMINAL As Integer = &H2000000
    Public Const LINECALLINFOSTATE_DIALPARAMS As Integer = &H4000000
    Public Const LINECALLINFOSTATE_MONITORMODES As Integer = &H8000000
    Public Const LINECALLINFOSTATE_TREATMENT As Integer = &H10000000
    Public Const LINECALLINFOSTATE_QOS As Integer = &H20000000
    Public Const LINECALLINFOSTATE_CALLDATA As Integer = &H40000000

    ''' <summary>
    ''' Media modes start at &amp;H2, and no constant in this group has the value &amp;H1. The group
    ''' ends at &amp;H8000, with each step one bit higher.
    ''' </summary>
    Public Const LINEMEDIAMODE_UNKNOWN As Integer = &H2        'Unknown media mode
    Public Const LINEMEDIAMODE_INTERACTIVEVOICE As Integer = &H4            'Interactive voice
    Public Const LINEMEDIAMODE_AUTOMATEDVOICE As Integer = &H8            'Recorded voice
    Public Const LINEMEDIAMODE_DATAMODEM As Integer = &H10           'Data modem
    Public Const LINEMEDIAMODE_G3FAX As Integer = &H20            'Fax
    Public Const LINEMEDIAMODE_TDD As Integer = &H40
    Public Const LINEMEDIAMODE_G4FAX As Integer = &H80           'Group 4 fax
    Public Const LINEMEDIAMODE_DIGITALDATA As Integer = &H100          'Digital data
    Public Const LINEMEDIAMODE_TELETEX As Integer = &H200          'Teletex
    Public Const LINEMEDIAMODE_VIDEOTEX As Integer = &H400          'Videotex
    Public Const LINEMEDIAMODE_TELEX As Integer = &H800          'Telex
    Public Const LINEMEDIAMODE_MIXED As Integer = &H1000         'Mixed
    Public Const LINEMEDIAMODE_ADSI As Integer = &H2000         'Analog display services
    Public Const LINEMEDIAMODE_VOICEVIEW As Integer = &H4000         'Voice view
    Public Const LINEMEDIAMODE_VIDEO As Integer = &H8000         'Video

    ''' <summary>
    ''' Busy-mode bits, tested with And like the other single-bit groups.
    ''' </summary>
    Public Const LINEBUSYMODE_STATION As Integer = &H1
    Public Const LINEBUSYMODE_TRUNK As Integer = &H2
    Public Const LINEBUSYMODE_UNKNOWN As Integer = &H4
    Public Const LINEBUSYMODE_UNAVAIL As Integer = &H8

    ''' <summary>
    ''' Bearer-mode bits from &amp;H1 to &amp;H80, each a single bit, so several modes can be
    ''' carried in one Integer.
    ''' </summary>
    Public Const LINEBEARERMODE_VOICE As Integer = &H1        'Voice
    Public Const LINEBEARERMODE_SPEECH As Integer = &H2        'Speech
    Public Const LINEBEARERMODE_MULTIUSE As Integer = &H4        'Multi-use
    Public Const LINEBEARERMODE_DATA As Integer = &H8          'Data
    Public Const LINEBEARERMODE_ALTSPEECHDATA As Integer = &H10       'Alternate speech/data
    Public Const LINEBEARERMODE_NONCALLSIGNALING As Integer = &H20
    Public Const LINEBEARERMODE_PASSTHROUGH As Integer = &H40        'Pass-through
    Public Const LINEBEARERMODE_RESTRICTEDDATA As Integer = &H80        'Restricted data

    ''' <summary>
    ''' Only two park modes. They match the two park declarations, TapiLineParkDIRECTED and
    ''' TapiLineParkNONDIRECTED.
    ''' </summary>
    Public Const LINEPARKMODE_DIRECTED As Integer = &H1
    Public Const LINEPARKMODE_NONDIRECTED As Integer = &H2

    ''' <summary>
    ''' Dial-tone mode bits &amp;H1 to &amp;H20, each a single bit.
    ''' </summary>
    Public Const LINEDIALTONEMODE_NORMAL As Integer = &H1           'Normal
    Public Const LINEDIALTONEMODE_SPECIAL As Integer = &H2           'Special
    Public Const LINEDIALTONEMODE_INTERNAL As Integer = &H4          'Internal
    Public Const LINEDIALTONEMODE_EXTERNAL As Integer = &H8          'External
    Public Const LINEDIALTONEMODE_UNKNOWN As Integer = &H10           'Unknown
    Public Const LINEDIALTONEMODE_UNAVAIL As Integer = &H20           'Unavailable

    ''' <summary>
    ''' Completion mode bits. A single one of these is what TapiLineCompleteCall's CCompletionMode
    ''' would take, and the capability word from getCallCompletionModes can carry several.
    ''' </summary>
    Public Const LINECALLCOMPLMODE_CAMPON As Integer = &H1            'Camp-on
    Public Const LINECALLCOMPLMODE_CALLBACK As Integer = &H2            'Callback
    Public Const LINECALLCOMPLMODE_INTRUDE As Integer = &H4            'Intrude
    Public Const LINECALLCOMPLMODE_MESSAGE As Integer = &H8            ' Leave a message

    ''' <summary>
    ''' Lamp mode bits from &amp;H1 to &amp;H80. getPhoneLamp writes one of them back through its
    ''' ByRef CLampMode.
    ''' </summary>
    Public Const PHONELAMPMODE_DUMMY As Integer = &H1
    Public Const PHONELAMPMODE_OFF As Integer = &H2
    Public Const PHONELAMPMODE_STEADY As Integer = &H4
    Public Const PHONELAMPMODE_WINK As Integer = &H8
    Public Const PHONELAMPMODE_FLASH As Integer = &H10
    Public Const PHONELAMPMODE_FLUTTER As Integer = &H20
    Public Const PHONELAMPMODE_BROKENFLUTTER As Integer = &H40
    Public Const PHONELAMPMODE_UNKNOWN As Integer = &H80

    ''' <summary>
    ''' Hook-switch device bits, the values for the CHookSwitchDev arguments of the phone volume,
    ''' gain and hook-switch declarations.
    ''' </summary>
    Public Const PHONEHOOKSWITCHDEV_HANDSET As Integer = &H1
    Public Const PHONEHOOKSWITCHDEV_SPEAKER As Integer = &H2
    Public Const PHONEHOOKSWITCHDEV_HEADSET As Integer = &H4

    ''' <summary>
    ''' Hook-switch mode bits, the values for CHookSwitchMode. getPhoneHookSwitch writes one back by
    ''' reference.
    ''' </summary>
    Public Const PHONEHOOKSWITCHMODE_ONHOOK As Integer = &H1
    Public Const PHONEHOOKSWITCHMODE_MIC As Integer = &H2
    Public Const PHONEHOOKSWITCHMODE_SPEAKER As Integer = &H4
    Public Const PHONEHOOKSWITCHMODE_MICSPEAKER As Integer = &H8
    Public Const PHONEHOOKSWITCHMODE_UNKNOWN As Integer = &H10

    ''' <summary>
    ''' Four groups of four bits: unconditional at &amp;H1, busy at &amp;H10, no-answer at &amp;H100
    ''' and busy/no-answer at &amp;H1000. Within each group, internal is twice the base, external
    ''' four times and specific eight times, e.g. BUSYNAINTERNAL = &amp;H1000 * 2 = &amp;H2000.
    ''' UNKNOWN and UNAVAIL take the next two bits.
    ''' </summary>
    Public Const LINEFORWARDMODE_UNCOND As Integer = &H1
    Public Const LINEFORWARDMODE_UNCONDINTERNAL As Integer = &H2
    Public Const LINEFORWARDMODE_UNCONDEXTERNAL As Integer = &H4
    Public Const LINEFORWARDMODE_UNCONDSPECIFIC As Integer = &H8
    Public Const LINEFORWARDMODE_BUSY As Integer = &H10
    Public Const LINEFORWARDMODE_BUSYINTERNAL As Integer = &H20
    Public Const LINEFORWARDMODE_BUSYEXTERNAL As Integer = &H40
    Public Const LINEFORWARDMODE_BUSYSPECIFIC As Integer = &H80
    Public Const LINEFORWARDMODE_NOANSW As Integer = &H100
    Public Const LINEFORWARDMODE_NOANSWINTERNAL As Integer = &H200
    Public Const LINEFORWARDMODE_NOANSWEXTERNAL As Integer = &H400
    Public Const LINEFORWARDMODE_NOANSWSPECIFIC As Integer = &H800
    Public Const LINEFORWARDMODE_BUSYNA As Integer = &H1000
    Public Const LINEFORWARDMODE_BUSYNAINTERNAL As Integer = &H2000
    Public Const LINEFORWARDMODE_BUSYNAEXTERNAL As Integer = &H4000
    Public Const LINEFORWARDMODE_BUSYNASPECIFIC As Integer = &H8000
    Public Const LINEFORWARDMODE_UNKNOWN As Integer = &H10000
    Public Const LINEFORWARDMODE_UNAVAIL As Integer = &H20000

    ''' <summary>
    ''' Agent state bits &amp;H1 to &amp;H200. ACDsetAgentState takes a state and a next state; the
    ''' getters write masks of these bits back by reference.
    ''' </summary>
    Public Const LINEAGENTSTATE_LOGGEDOFF As Integer = &H1        'Logged off
    Public Const LINEAGENTSTATE_NOTREADY As Integer = &H2        'Not ready
    Public Const LINEAGENTSTATE_READY As Integer = &H4        'Ready
    Public Const LINEAGENTSTATE_BUSYACD As Integer = &H8        'Busy automatic call distribution
    Public Const LINEAGENTSTATE_BUSYINCOMING As Integer = &H10       'Busy incoming
    Public Const LINEAGENTSTATE_BUSYOUTBOUND As Integer = &H20       'Busy outbound
    Public Const LINEAGENTSTATE_BUSYOTHER As Integer = &H40       'Busy other
    Public Const LINEAGENTSTATE_WORKINGAFTERCALL As Integer = &H80       'Work after call
    Public Const LINEAGENTSTATE_UNKNOWN As Integer = &H100       'Unknown
    Public Const LINEAGENTSTATE_UNAVAIL As Integer = &H200       'Unavailable

    ''' <summary>
    ''' Agent feature bits &amp;H1 to &amp;H20, the same bit values as the first six agent states
    ''' but a separate meaning. A mask must be tested against the group it came from.
    ''' </summary>
    Public Const LINEAGENTFEATURE_SETAGENTGROUP As Integer = &H1
    Public Const LINEAGENTFEATURE_SETAGENTSTATE As Integer = &H2
    Public Const LINEAGENTFEATURE_SETAGENTACTIVITY As Integer = &H4
    Public Const LINEAGENTFEATURE_AGENTSPECIFIC As Integer = &H8
    Public Const LINEAGENTFEATURE_GETAGENTACTIVITYLIST As Integer = &H10
    Public Const LINEAGENTFEATURE_GETAGENTGROUP As Integer = &H20

    ''' <summary>
    ''' Agent status bits &amp;H1 to &amp;H100, describing what changed rather than the state
    ''' itself.
    ''' </summary>
    Public Const LINEAGENTSTATUS_GROUP As Integer = &H1
    Public Const LINEAGENTSTATUS_STATE As Integer = &H2
    Public Const LINEAGENTSTATUS_NEXTSTATE As Integer = &H4
    Public Const LINEAGENTSTATUS_ACTIVITY As Integer = &H8
    Public Const LINEAGENTSTATUS_ACTIVITYLIST As Integer = &H10
    Public Const LINEAGENTSTATUS_GROUPLIST As Integer = &H20
    Public Const LINEAGENTSTATUS_CAPSCHANGE As Integer = &H40
    Public Const LINEAGENTSTATUS_VALIDSTATES As Integer = &H80
    Public Const LINEAGENTSTATUS_VALIDNEXTSTATES As Integer = &H100

    ''' <summary>
    ''' Sequential selector codes 1 to 4 for the ACD_TSP argument of ACDAgentInit. They have no As
    ''' clause and so are typed Integer from their literal. Only one is passed at a time.
    ''' </summary>
    Public Const ACDTSP_HICOM = 1
    Public Const ACDTSP_NITSUKO_DX500 = 2
    Public Const ACDTSP_NORTELMERIDIAN_PACKAGE_AB = 3
    Public Const ACDTSP_NORTELMERIDIAN_PACKAGE_CD = 4


    ''' <summary>
    ''' Line device state bits, listed in ascending order with gaps between them. A status word is
    ''' tested with And, e.g. (s And LINEDEVSTATE_OUTOFSERVICE) &lt;&gt; 0.
    ''' </summary>
    Public Const LINEDEVSTATE_OTHER As Integer = &H1        'Other
    Public Const LINEDEVSTATE_CONNECTED As Integer = &H4
    Public Const LINEDEVSTATE_DISCONNECTED As Integer = &H8
    Public Const LINEDEVSTATE_INSERVICE As Integer = &H40
    Public Const LINEDEVSTATE_OUTOFSERVICE As Integer = &H80       'Out of service
    Public Const LINEDEVSTATE_MAINTENANCE As Integer = &H100      'Maintenance mode
    Public Const LINEDEVSTATE_OPEN As Integer = &H200
    Public Const LINEDEVSTATE_CLOSE As Integer = &H400
    Public Const LINEDEVSTATE_REINIT As Integer = &H40000      'Reinit
    Public Const LINEDEVSTATE_CAPSCHANGE As Integer = &H100000     'Service changed
    Public Const LINEDEVSTATE_CONFIGCHANGE As Integer = &H200000     'Configuration changed
    Public Const LINEDEVSTATE_TRANSLATECHANGE As Integer = &H400000     'Translation changed
    Public Const LINEDEVSTATE_REMOVED As Integer = &H1000000    'device is being removed

    ''' <summary>
    ''' The sixteen reason bits cover &amp;H1 to &amp;H8000 with each bit used exactly once, though
    ''' not in listed order.
    ''' </summary>
    Public Const LINECALLREASON_DIRECT As Integer = &H1        'Direct call
    Public Const LINECALLREASON_FWDBUSY As Integer = &H2        'Call is forwarded because of busy
    Public Const LINECALLREASON_FWDNOANSWER As Integer = &H4        'Call is forwarded because of no answer
    Public Const LINECALLREASON_FWDUNCOND As Integer = &H8        'Unconditional call forward
    Public Const LINECALLREASON_PICKUP As Integer = &H10       'Call is a pickup call
    Public Const LINECALLREASON_UNPARK As Integer = &H20       'Call is an unpark
    Public Const LINECALLREASON_REDIRECT As Integer = &H40   'Call is a redirect
    Public Const LINECALLREASON_CALLCOMPLETION As Integer = &H80       'Call completion
    Public Const LINECALLREASON_TRANSFER As Integer = &H100      'The call is a transfer
    Public Const LINECALLREASON_REMINDER As Integer = &H200      ' The call is a reminder
    Public Const LINECALLREASON_UNKNOWN As Integer = &H400      'Unknown
    Public Const LINECALLREASON_UNAVAIL As Integer = &H800      'Unavailable
    ''' <summary>
    ''' CAMPEDON (&amp;H4000) is listed before INTRUDE (&amp;H1000) and PARKED (&amp;H2000). Order
    ''' in the source does not matter, since each name has its own distinct bit.
    ''' </summary>
    Public Const LINECALLREASON_CAMPEDON As Integer = &H4000     'Call is camped On
    Public Const LINECALLREASON_INTRUDE As Integer = &H1000     'Intrusion call
    Public Const LINECALLREASON_PARKED As Integer = &H2000     'Put Call On park
    Public Const LINECALLREASON_ROUTEREQUEST As Integer = &H8000     'Call is a route request

    ''' <summary>
    ''' Origin bits &amp;H1, &amp;H2, &amp;H4, then &amp;H10 to &amp;H80; no constant in this group
    ''' has the value &amp;H8.
    ''' </summary>
    Public Const LINECALLORIGIN_OUTBOUND As Integer = &H1        'Outbound call
    Public Const LINECALLORIGIN_INTERNAL As Integer = &H2        'Internal call
    Public Const LINECALLORIGIN_EXTERNAL As Integer = &H4        'External (outside) call
    Public Const LINECALLORIGIN_UNKNOWN As Integer = &H10       'Unknown
    Public Const LINECALLORIGIN_UNAVAIL As Integer = &H20       'Unavailable
    Public Const LINECALLORIGIN_CONFERENCE As Integer = &H40       'Conference
    Public Const LINECALLORIGIN_INBOUND As Integer = &H80       'Inbound

    ''' <summary>
    ''' Privilege values for the CCallPrivilege arguments of TapiLineOpen, TapiLineOpenAll and
    ''' TapiLineSetCallPrivilege.
    ''' </summary>
    Public Const LINECALLPRIVILEGE_NONE As Integer = &H1        'No privilege
    Public Const LINECALLPRIVILEGE_MONITOR As Integer = &H2        'Monitoring privilege, call to monitor mode
    Public Const LINECALLPRIVILEGE_OWNER As Integer = &H4        'Owner privilege
    'Constantes pour les caracteristiques d'appels ...



    Public Const LINECALLFEATURE_ACCEPT As Integer = &H1        'Accept the call
    ''' <summary>
    ''' All 32 bits of the word are used, one per feature, from &amp;H1 to &amp;H80000000. A feature
    ''' word from getCallFeatures or getActiveCallFeatures is tested with (features And
    ''' LINECALLFEATURE_HOLD) &lt;&gt; 0.
    ''' </summary>
    Public Const LINECALLFEATURE_ADDTOCONF As Integer = &H2        'Add call to conference
    Public Const LINECALLFEATURE_ANSWER As Integer = &H4        'Answer the call
    Public Const LINECALLFEATURE_BLINDTRANSFER As Integer = &H8        'Not applicable
    Public Const LINECALLFEATURE_COMPLETECALL As Integer = &H10       'Camp On or callback
    Public Const LINECALLFEATURE_COMPLETETRANSF As Integer = &H20       'Initiate Transfer to airing
    Public Const LINECALLFEATURE_DIAL As Integer = &H40       'Send digits
    Public Const LINECALLFEATURE_DROP As Integer = &H80       'Drop or disconnect
    Public Const LINECALLFEATURE_GATHERDIGITS As Integer = &H100      'not applicable
    Public Const LINECALLFEATURE_GENERATEDIGITS As Integer = &H200      'not applicable
    Public Const LINECALLFEATURE_GENERATETONE As Integer = &H400      'Not applicable
    Public Const LINECALLFEATURE_HOLD As Integer = &H800      'Hold
    Public Const LINECALLFEATURE_MONITORDIGITS As Integer = &H1000     'Not applicable
    Public Const LINECALLFEATURE_MONITORMEDIA As Integer = &H2000     'Not Applicable
    Public Const LINECALLFEATURE_MONITORTONES As Integer = &H4000     'Not Applicable
    Public Const LINECALLFEATURE_PARK As Integer = &H8000     'Park or unpark
    Public Const LINECALLFEATURE_PREPAREADDCONF As Integer = &H10000    ' Prepare to Add to conference
    Public Const LINECALLFEATURE_REDIRECT As Integer = &H20000    'Redirect
    Public Const LINECALLFEATURE_REMOVEFROMCONF As Integer = &H40000    'Remove from conference
    Public Const LINECALLFEATURE_SECURECALL As Integer = &H80000    ' Protect the Call
    Public Const LINECALLFEATURE_SENDUSERUSER As Integer = &H100000   'Not applicable
    Public Const LINECALLFEATURE_SETCALLPARAMS As Integer = &H200000   'Not applicable
    Public Const LINECALLFEATURE_SETMEDIACONTROL As Integer = &H400000   'Not Applicable
    Public Const LINECALLFEATURE_SETTERMINAL As Integer = &H800000   'Not applicable
    Public Const LINECALLFEATURE_SETUPCONF As Integer = &H1000000  'Setup Hold for conference phase
    Public Const LINECALLFEATURE_SETUPTRANSFER As Integer = &H2000000  ' Setup Hold for transfer phase
    Public Const LINECALLFEATURE_SWAPHOLD As Integer = &H4000000  'Not applicable
    Public Const LINECALLFEATURE_UNHOLD As Integer = &H8000000  'Unhold
    Public Const LINECALLFEATURE_RELEASEUSERUSERINFO As Integer = &H10000000 'Not applicable
    Public Const LINECALLFEATURE_SETTREATMENT As Integer = &H20000000 'Not applicable
    Public Const LINECALLFEATURE_SETQOS As Integer = &H40000000 'Not applicable
    ''' <summary>
    ''' An unsuffixed &amp;H80000000 is an Integer with the sign bit set, so this equals
    ''' -2147483648, Integer.MinValue. Any feature word with this bit is negative, so tests such as
    ''' features &gt; 0 give the wrong answer; only an And test is reliable.
    ''' </summary>
    Public Const LINECALLFEATURE_SETCALLDATA As Integer = &H80000000 'Not applicable
    ''' <summary>
    ''' Second feature word, &amp;H1 to &amp;H200. These bits overlap the low LINECALLFEATURE_ bits,
    ''' so they are checked only against the result of getCallFeatures2.
    ''' </summary>
    Public Const LINECALLFEATURE2_NOHOLDCONFERENCE As Integer = &H1        'not applicable
    Public Const LINECALLFEATURE2_ONESTEPTRANSFER As Integer = &H2        'Not applicable
    Public Const LINECALLFEATURE2_COMPLCAMPON As Integer = &H4        'Camp On (pending)
    Public Const LINECALLFEATURE2_COMPLCALLBACK As Integer = &H8        'Callback (pending)
    Public Const LINECALLFEATURE2_COMPLINTRUDE As Integer = &H10       'Intrude
    Public Const LINECALLFEATURE2_COMPLMESSAGE As Integer = &H20       'Not applicable
    Public Const LINECALLFEATURE2_TRANSFERNORM As Integer = &H40       'Single-step transfer (show3 party)
    Public Const LINECALLFEATURE2_TRANSFERCONF As Integer = &H80       'single-step transfer-conf (drop both)
    Public Const LINECALLFEATURE2_PARKDIRECT As Integer = &H100      'Direct park
    Public Const LINECALLFEATURE2_PARKNONDIRECT As Integer = &H200      'Indirect park

    ''' <summary>
    ''' The two values for CTransMode in TapiLineCompleteTransfer.
    ''' </summary>
    Public Const LINETRANSFERMODE_TRANSFER As Integer = &H1        'Call is transfered
    Public Const LINETRANSFERMODE_CONFERENCE As Integer = &H2        'Call is in a conference

    ''' <summary>
    ''' Connected-mode bits &amp;H1 to &amp;H10, each a single bit.
    ''' </summary>
    Public Const LINECONNECTEDMODE_ACTIVE As Integer = &H1        'Call is active
    Public Const LINECONNECTEDMODE_INACTIVE As Integer = &H2        'Call is not active
    Public Const LINECONNECTEDMODE_ACTIVEHELD As Integer = &H4        'Call is active but was held
    Public Const LINECONNECTEDMODE_INACTIVEHELD As Integer = &H8        'Call is not active but was held
    Public Const LINECONNECTEDMODE_CONFIRMED As Integer = &H10       'Connected mode is confirmed


    ''' <summary>
    ''' Twenty bits covering &amp;H1 to &amp;H80000, each used once. BLOCKED, CANCELLED and
    ''' DONOTDISTURB are listed out of numeric order.
    ''' </summary>
    Public Const LINEDISCONNECTMODE_NORMAL As Integer = &H1
    Public Const LINEDISCONNECTMODE_UNKNOWN As Integer = &H2
    Public Const LINEDISCONNECTMODE_REJECT As Integer = &H4       ' call rejected
    Public Const LINEDISCONNECTMODE_PICKUP As Integer = &H8       ' The call has been picked
    Public Const LINEDISCONNECTMODE_FORWARDED As Integer = &H10      ' Call is forwarded
    Public Const LINEDISCONNECTMODE_BUSY As Integer = &H20      ' The called address is busy
    Public Const LINEDISCONNECTMODE_NOANSWER As Integer = &H40      ' The called address does not answer
    Public Const LINEDISCONNECTMODE_BADADDRESS As Integer = &H80      ' Call has a bad address
    Public Const LINEDISCONNECTMODE_UNREACHABLE As Integer = &H100     ' Call is unreachable
    Public Const LINEDISCONNECTMODE_CONGESTION As Integer = &H200     ' Call has control congestion
    Public Const LINEDISCONNECTMODE_INCOMPATIBLE As Integer = &H400     ' Call is incompatible
    Public Const LINEDISCONNECTMODE_UNAVAIL As Integer = &H800     ' the call is disconnected due to failure
    ''' <summary>
    ''' &amp;H20000 and &amp;H80000 appear here, ahead of &amp;H40000 and the &amp;H1000 to
    ''' &amp;H10000 run that follow. The values stay distinct, so the listing order has no effect.
    ''' </summary>
    Public Const LINEDISCONNECTMODE_BLOCKED As Integer = &H20000    ' Call is blocked
    Public Const LINEDISCONNECTMODE_CANCELLED As Integer = &H80000    ' Call is cancelled
    Public Const LINEDISCONNECTMODE_DONOTDISTURB As Integer = &H40000    ' Do not disturb is on
    Public Const LINEDISCONNECTMODE_NODIALTONE As Integer = &H1000     ' No dialtone
    Public Const LINEDISCONNECTMODE_NUMBERCHANGED As Integer = &H2000     ' Number has been changed
    Public Const LINEDISCONNECTMODE_OUTOFORDER As Integer = &H4000     ' Out of Order
    Public Const LINEDISCONNECTMODE_TEMPFAILURE As Integer = &H8000     ' Temporary Failure
    Public Const LINEDISCONNECTMODE_QOSUNAVAIL As Integer = &H10000    ' QOS Unavailable

    ''' <summary>
    ''' Two offering-mode bits.
    ''' </summary>
    Public Const LINEOFFERINGMODE_ACTIVE As Integer = &H1        'Call is active
    Public Const LINEOFFERINGMODE_INACTIVE As Integer = &H2        'Call is not active

    ''' <summary>
    ''' The two values for the CAddressMode arguments of TapiLineDial and TapiLinePredictiveDial.
    ''' </summary>
    Public Const LINEADDRESSMODE_ADDRESSID As Integer = &H1        'Address ID
    Public Const LINEADDRESSMODE_DIALABLEADDR As Integer = &H2        'Dialable address

    ''' <summary>
    ''' Declared As Short, unlike most constants here. They widen implicitly to the Integer
    ''' CDigitMode parameter of TapiLineMonitorDigits.
    ''' </summary>
    Public Const LINEDIGITMODE_PULSE As Short = &H1
    Public Const LINEDIGITMODE_DTMF As Short = &H2
    Public Const LINEDIGITMODE_DTMFEND As Short = &H4

    ''' <summary>
    ''' Special-information bits &amp;H1 to &amp;H10.
    ''' </summary>
    Public Const LINESPECIALINFO_NOCIRCUIT As Integer = &H1
    Public Const LINESPECIALINFO_CUSTIRREG As Integer = &H2
    Public Const LINESPECIALINFO_REORDER As Integer = &H4
    Public Const LINESPECIALINFO_UNKNOWN As Integer = &H8
    Public Const LINESPECIALINFO_UNAVAIL As Integer = &H10

    ''' <summary>
    ''' Small negative Short codes from 0 to -19, each one lower than the last. They are far from
    ''' the LINEERR_ values, which all lie just above Integer.MinValue, so codes from the two
    ''' families never coincide.
    ''' </summary>
    Public Const TAPIERR_CONNECTED As Short = 0       'request succeeded
    Public Const TAPIERR_DROPPED As Short = -1      'request succeeded, but d/c midway
    Public Const TAPIERR_NOREQUESTRECIPIENT As Short = -2 'no application has registered for requests
    Public Const TAPIERR_REQUESTQUEUEFULL As Short = -3 'too many outstanding (un-cancelled) requests 
    Public Const TAPIERR_INVALDESTADDRESS As Short = -4 'destination address in request is invalid 
    Public Const TAPIERR_INVALWINDOWHANDLE As Short = -5 'm_hWnd contains an invalid window handle    
    Public Const TAPIERR_INVALDEVICECLASS As Short = -6 ' dwDeviceClassSize or *lpDeviceClass invalid  
    Public Const TAPIERR_INVALDEVICEID As Short = -7 'dwDeviceID invalid     
    Public Const TAPIERR_DEVICECLASSUNAVAIL As Short = -8 '  device class not present on system      
    Public Const TAPIERR_DEVICEIDUNAVAIL As Short = -9 ' only valid when CTapiRequestMakeCall is active     
    Public Const TAPIERR_DEVICEINUSE As Short = -10 'only valid when CTapiRequest-derived             
    Public Const TAPIERR_DESTBUSY As Short = -11 ' only valid when using CTapiRequestMakeCall
    Public Const TAPIERR_DESTNOANSWER As Short = -12 'only valid when using CTapiRequestMakeCall 
    Public Const TAPIERR_DESTUNAVAIL As Short = -13 ' only valid when using CTapiRequestMakeCall 
    Public Const TAPIERR_UNKNOWNWINHANDLE As Short = -14 ' Invalid window handle passed to Add/Removeto/from 
    Public Const TAPIERR_UNKNOWNREQUESTID As Short = -15      '  request ID is invalid                 
    Public Const TAPIERR_REQUESTFAILED As Short = -16      '  TSPI request failed;                  
    Public Const TAPIERR_REQUESTCANCELLED As Short = -17      '  request canceled by application (or shutting down or reinitialized) 

    ''' <summary>
    ''' These continue the sequence at -18 and -19 after a blank line; the values are still
    ''' consecutive.
    ''' </summary>
    Public Const TAPIERR_INVALPOINTER As Short = -18 'Invalid pointer error    
    Public Const TAPIERR_NOTADMIN As Short = -19 'member function denied access, TSPI is available 

    ''' <summary>
    ''' Each LINEERR_ value is Integer.MinValue plus a small offset, i.e. &amp;H80000000 Or n:
    ''' ALLOCATED is n = 1 (-2147483647) and BADDEVICEID is n = 2 (-2147483646). Every one is
    ''' negative, so none can be mistaken for a zero or positive result.
    ''' </summary>
    Public Const LINEERR_ALLOCATED As Integer = (-2147483647)     'Allocated
    Public Const LINEERR_BADDEVICEID As Integer = (-2147483646)     'Bad Device ID
    Public Const LINEERR_BEARERMODEUNAVAIL As Integer = (-2147483645)     'Bearer mode unavailable
    Public Const LINEERR_CALLUNAVAIL As Integer = (-2147483643)     'Call unavailable
    Public Const LINEERR_COMPLETIONOVERRUN As Integer = (-2147483642)     'Completion overrun
    Public Const LINEERR_CONFERENCEFULL As Integer = (-2147483641)     'Conference full
    Public Const LINEERR_DIALBILLING As Integer = (-2147483640)     'Dial billing
    Public Const LINEERR_DIALDIALTONE As Integer = (-2147483639)     'Dial tone
    Public Const LINEERR_DIALPROMPT As Integer = (-2147483638)     'Dial prompt
    Public Const LINEERR_DIALQUIET As Integer = (-2147483637)     'Dial quiet
    Public Const LINEERR_INCOMPATIBLEAPIVERSION As Integer = (-2147483636)     'Incompatible API version
    Public Const LINEERR_INCOMPATIBLEEXTVERSION As Integer = (-2147483635)     'Incompatible extension version
    Public Const LINEERR_INIFILECORRUPT As Integer = (-2147483634)     'INI file corrupt
    Public Const LINEERR_INUSE As Integer = (-2147483633)     'Line in use
    Public Const LINEERR_INVALADDRESS As Integer = (-2147483632)     'Bad address
    Public Const LINEERR_INVALADDRESSID As Integer = (-2147483631)     'Invalid address ID
    Public Const LINEERR_INVALADDRESSMODE As Integer = (-2147483630)     'Invalid address mode
    Public Const LINEERR_INVALADDRESSSTATE As Integer = (-2147483629)     'Invalid address state
    Public Const LINEERR_INVALAPPHANDLE As Integer = (-2147483628)     'Invalid application handle
    Public Const LINEERR_INVALAPPNAME As Integer = (-2147483627)     'Bad application name
    Public Const LINEERR_INVALBEARERMODE As Integer = (-2147483626)     'Invalid bearer mode
    Public Const LINEERR_INVALCALLCOMPLMODE As Integer = (-2147483625)     'Invalid call completion mode
    Public Const LINEERR_INVALCALLHANDLE As Integer = (-2147483624)     'Invalid call handle
    Public Const LINEERR_INVALCALLPARAMS As Integer = (-2147483623)     'Invalid call parameters
    Public Const LINEERR_INVALCALLPRIVILEGE As Integer = (-2147483622)     'Invalid call privilege
    Public Const LINEERR_INVALCALLSELECT As Integer = (-2147483621)     'Invalid call select parameter
    Public Const LINEERR_INVALCALLSTATE As Integer = (-2147483620)     'Invalid call state
    Public Const LINEERR_INVALCALLSTATELIST As Integer = (-2147483619)     'Invalid call state list
    Public Const LINEERR_INVALCARD As Integer = (-2147483618)     'Invalid card
    Public Const LINEERR_INVALCOMPLETIONID As Integer = (-2147483617)     'Invalid completion ID
    Public Const LINEERR_INVALCONFCALLHANDLE As Integer = (-2147483616)     'Invalid conference call handle
    Public Const LINEERR_INVALCONSULTCALLHANDLE As Integer = (-2147483615)     'Invalid consultation call handle
    Public Const LINEERR_INVALCOUNTRYCODE As Integer = (-2147483614)     'Invalid country code
    Public Const LINEERR_INVALDEVICECLASS As Integer = (-2147483613)     'Invalid device class
    Public Const LINEERR_INVALDEVICEHANDLE As Integer = (-2147483612)     'Invalid device handle
    Public Const LINEERR_INVALDIALPARAMS As Integer = (-2147483611)     'Invalid dial parameters
    Public Const LINEERR_INVALDIGITLIST As Integer = (-2147483610)     'Invalid digit list
    Public Const LINEERR_INVALDIGITMODE As Integer = (-2147483609)     'Invalid digit mode
    Public Const LINEERR_INVALDIGITS As Integer = (-2147483608)     'Invalid digits
    Public Const LINEERR_INVALEXTVERSION As Integer = (-2147483607)     'Invalid extension version
    Public Const LINEERR_INVALGROUPID As Integer = (-2147483606)     'Invalid group ID
    Public Const LINEERR_INVALLINEHANDLE As Integer = (-2147483605)     'Invalid line handle
    Public Const LINEERR_INVALLINESTATE As Integer = (-2147483604)     'Invalid line state
    Public Const LINEERR_INVALLOCATION As Integer = (-2147483603)     'Invalid location
    Public Const LINEERR_INVALMEDIALIST As Integer = (-2147483602)     'Invalid media list
    Public Const LINEERR_INVALMEDIAMODE As Integer = (-2147483601)     'Invalid media mode
    Public Const LINEERR_INVALMESSAGEID As Integer = (-2147483600)     'Invalid message ID
    ''' <summary>
    ''' INVALPARAM is n = 50 (-2147483598), two above INVALMESSAGEID at n = 48. Offsets are not all
    ''' consecutive, so the constants are matched by value and not by position.
    ''' </summary>
    Public Const LINEERR_INVALPARAM As Integer = (-2147483598)     'Invalid parameter
    Public Const LINEERR_INVALPARKID As Integer = (-2147483597)     'Invalid park ID
    Public Const LINEERR_INVALPARKMODE As Integer = (-2147483596)     'Invalid park mode
    Public Const LINEERR_INVALPOINTER As Integer = (-2147483595)     'Invalid pointer
    Public Const LINEERR_INVALPRIVSELECT As Integer = (-2147483594)     'Invalid privilege select parameter
    Public Const LINEERR_INVALRATE As Integer = (-2147483593)     'Invalid rate
    Public Const LINEERR_INVALREQUESTMODE As Integer = (-2147483592)     'Invalid request mode
    Public Const LINEERR_INVALTERMINALID As Integer = (-2147483591)     'Invalid terminal identifier
    Public Const LINEERR_INVALTERMINALMODE As Integer = (-2147483590)     'Invalid terminal mode
    Public Const LINEERR_INVALTIMEOUT As Integer = (-2147483589)     'Invalid time-out value
    Public Const LINEERR_INVALTONE As Integer = (-2147483588)     'Invalid tone
    Public Const LINEERR_INVALTONELIST As Integer = (-2147483587)     'Invalid tone list
    Public Const LINEERR_INVALTONEMODE As Integer = (-2147483586)     'Invalid tone mode
    Public Const LINEERR_INVALTRANSFERMODE As Integer = (-2147483585)     'Invalid transfer mode
    Public Const LINEERR_LINEMAPPERFAILED As Integer = (-2147483584)     'Line-mapper failed
    Public Const LINEERR_NOCONFERENCE As Integer = (-2147483583)     'No conference
    Public Const LINEERR_NODEVICE As Integer = (-2147483582)     'No device
    Public Const LINEERR_NODRIVER As Integer = (-2147483581)     'No driver
    Public Const LINEERR_NOMEM As Integer = (-2147483580)     'No memory
    Public Const LINEERR_NOREQUEST As Integer = (-2147483579)     'No request
    Public Const LINEERR_NOTOWNER As Integer = (-2147483578)     'Not owner
    Public Const LINEERR_NOTREGISTERED As Integer = (-2147483577)     'Not registered
    Public Const LINEERR_OPERATIONFAILED As Integer = (-2147483576)     'Operation failed
    Public Const LINEERR_OPERATIONUNAVAIL As Integer = (-2147483575)     'Operation unavailable
    Public Const LINEERR_RATEUNAVAIL As Integer = (-2147483574)     'Rate unavailable
    Public Const LINEERR_RESOURCEUNAVAIL As Integer = (-2147483573)     'Resource unavailable
    Public Const LINEERR_REQUESTOVERRUN As Integer = (-2147483572)     'Request overrun
    Public Const LINEERR_STRUCTURETOOSMALL As Integer = (-2147483571)     'Structure too small
    Public Const LINEERR_TARGETNOTFOUND As Integer = (-2147483570)     'Target not found
    Public Const LINEERR_TARGETSELF As Integer = (-2147483569)     'Target self
    Public Const LINEERR_UNINITIALIZED As Integer = (-2147483568)     'Uninitialized
    Public Const LINEERR_USERUSERINFOTOOBIG As Integer = (-2147483567)     'User user info too big
    Public Const LINEERR_REINIT As Integer = (-2147483566)     'Reinit
    Public Const LINEERR_ADDRESSBLOCKED As Integer = (-2147483565)     'Address blocked
    Public Const LINEERR_BILLINGREJECTED As Integer = (-2147483564)     'Billing rejected
    Public Const LINEERR_INVALFEATURE As Integer = (-2147483563)     'Invalid feature
    Public Const LINEERR_NOMULTIPLEINSTANCE As Integer = (-2147483562)     'No multiple instance
    Public Const LINEERR_INVALAGENTID As Integer = (-2147483561)     'Invalid Agent ID
    Public Const LINEERR_INVALAGENTGROUP As Integer = (-2147483560)     'Invalid agent group
    Public Const LINEERR_INVALPASSWORD As Integer = (-2147483559)     ' Invalid password
    Public Const LINEERR_INVALAGENTSTATE As Integer = (-2147483558)     'Invalid Agent State
    Public Const LINEERR_INVALAGENTACTIVITY As Integer = (-2147483557)     ' Invalid activity
    Public Const LINEERR_DIALVOICEDETECT As Integer = (-2147483556)     ' Voice detected during dialing
    Public Const LINEERR_USERCANCELLED As Integer = (-2147483555)     ' User cancelled configuration
    Public Const LINEERR_INVALADDRESSTYPE As Integer = (-2147483554)     ' Specified line does not support specifiedaddresses
    Public Const LINEERR_INVALAGENTSESSIONSTATE As Integer = (-2147483553)     ' Requested state transition is unknown
    ''' <summary>
    ''' This is the highest offset, n = 96, i.e. &amp;H80000060. The vendor button function
    ''' &amp;H80000060 further down has the same Integer value, so a number is interpreted by the
    ''' call or message it came from.
    ''' </summary>
    Public Const LINEERR_DISCONNECTED As Integer = (-2147483552)     ' The call was dropped during processing

    ''==============Symbolic constants for button functions and lamp modes
    Public Const PHONEBUTTONFUNCTION_UNKNOWN As Integer = &H0         'unknown function
    ''' <summary>
    ''' Button functions are sequential codes from 0 to &amp;H2E, not bits, and are compared with =.
    ''' An And test would confuse them: CONNECT (7) has every bit of CONFERENCE (1), TRANSFER (2)
    ''' and HOLD (4).
    ''' </summary>
    Public Const PHONEBUTTONFUNCTION_CONFERENCE As Integer = &H1         'conference
    Public Const PHONEBUTTONFUNCTION_TRANSFER As Integer = &H2         'transfer
    Public Const PHONEBUTTONFUNCTION_DROP As Integer = &H3         'drop
    Public Const PHONEBUTTONFUNCTION_HOLD As Integer = &H4         'place call on hold
    Public Const PHONEBUTTONFUNCTION_RECALL As Integer = &H5         'recall
    Public Const PHONEBUTTONFUNCTION_DISCONNECT As Integer = &H6         'disconnect
    Public Const PHONEBUTTONFUNCTION_CONNECT As Integer = &H7         'connect
    Public Const PHONEBUTTONFUNCTION_MSGWAITON As Integer = &H8         'turn message waiting lamp on
    Public Const PHONEBUTTONFUNCTION_MSGWAITOFF As Integer = &H9         'turn message waiting lamp off
    Public Const PHONEBUTTONFUNCTION_RING As Integer = &HA         'change ringer
    Public Const PHONEBUTTONFUNCTION_ABBREVDIAL As Integer = &HB         'abbreviated dial
    Public Const PHONEBUTTONFUNCTION_FORWARD As Integer = &HC         'forward
    Public Const PHONEBUTTONFUNCTION_PICKUP As Integer = &HD         'group pick-up
    Public Const PHONEBUTTONFUNCTION_RINGAGAIN As Integer = &HE         'repeat ringing
    Public Const PHONEBUTTONFUNCTION_PARK As Integer = &HF         'park
    Public Const PHONEBUTTONFUNCTION_REJECT As Integer = &H10        'reject
    Public Const PHONEBUTTONFUNCTION_REDIRECT As Integer = &H11        'redirect
    Public Const PHONEBUTTONFUNCTION_MUTE As Integer = &H12        'mute
    Public Const PHONEBUTTONFUNCTION_VOLUMEUP As Integer = &H13        'increase speaker volume
    Public Const PHONEBUTTONFUNCTION_VOLUMEDOWN As Integer = &H14        'decrease speaker volume
    Public Const PHONEBUTTONFUNCTION_SPEAKERON As Integer = &H15        'turn the speakerphone on
    Public Const PHONEBUTTONFUNCTION_SPEAKEROFF As Integer = &H16        'turn the speakerphone off
    Public Const PHONEBUTTONFUNCTION_FLASH As Integer = &H17        'flash hookswitch
    Public Const PHONEBUTTONFUNCTION_DATAON As Integer = &H18        'switch to data (modem) connection
    Public Const PHONEBUTTONFUNCTION_DATAOFF As Integer = &H19        'switch to voice connection
    Public Const PHONEBUTTONFUNCTION_DONOTDISTURB As Integer = &H1A        'do not disturb
    Public Const PHONEBUTTONFUNCTION_INTERCOM As Integer = &H1B        'intercom
    Public Const PHONEBUTTONFUNCTION_BRIDGEDAPP As Integer = &H1C        'bridged call appearance
    Public Const PHONEBUTTONFUNCTION_BUSY As Integer = &H1D
    Public Const PHONEBUTTONFUNCTION_CALLAPP As Integer = &H1E
    Public Const PHONEBUTTONFUNCTION_DATETIME As Integer = &H1F
    Public Const PHONEBUTTONFUNCTION_DIRECTORY As Integer = &H20
    Public Const PHONEBUTTONFUNCTION_COVER As Integer = &H21
    Public Const PHONEBUTTONFUNCTION_CALLID As Integer = &H22
    Public Const PHONEBUTTONFUNCTION_LASTNUM As Integer = &H23
    Public Const PHONEBUTTONFUNCTION_NIGHTSRV As Integer = &H24
    Public Const PHONEBUTTONFUNCTION_SENDCALLS As Integer = &H25
    Public Const PHONEBUTTONFUNCTION_MSGINDICATOR As Integer = &H26
    Public Const PHONEBUTTONFUNCTION_REPDIAL As Integer = &H27
    Public Const PHONEBUTTONFUNCTION_SETREPDIAL As Integer = &H28
    Public Const PHONEBUTTONFUNCTION_SYSTEMSPEED As Integer = &H29
    Public Const PHONEBUTTONFUNCTION_STATIONSPEED As Integer = &H2A
    Public Const PHONEBUTTONFUNCTION_CAMPON As Integer = &H2B
    Public Const PHONEBUTTONFUNCTION_SAVEREPEAT As Integer = &H2C
    Public Const PHONEBUTTONFUNCTION_QUEUECALL As Integer = &H2D
    ''' <summary>
    ''' NONE is &amp;H2E, the highest standard code. Values with the high bit set belong to the
    ''' vendor-prefixed block below.
    ''' </summary>
    Public Const PHONEBUTTONFUNCTION_NONE As Integer = &H2E

    ''' <summary>
    ''' These codes have the sign bit set, so they are negative Integers: &amp;H80000056 =
    ''' -2147483562. That keeps them clear of the 0 to &amp;H2E standard codes, but it equals
    ''' LINEERR_NOMULTIPLEINSTANCE, so a number is interpreted by where it came from.
    ''' </summary>
    Public Const SIEMENSBUTTONFUNCTION_GENCALLKEY As Integer = &H80000056
    Public Const SIEMENSBUTTONFUNCTION_SELECTLANGUAGE As Integer = &H80000057
    Public Const SIEMENSBUTTONFUNCTION_REMOTEFLASH As Integer = &H80000058
    Public Const SIEMENSBUTTONFUNCTION_DIALPADKEYA As Integer = &H80000059
    ''' <summary>
    ''' This follows &amp;H80000059 and jumps to &amp;H80000060. Each name still has its own
    ''' distinct value, matched with =.
    ''' </summary>
    Public Const SIEMENSBUTTONFUNCTION_DIALPADKEYB As Integer = &H80000060
    Public Const SIEMENSBUTTONFUNCTION_DIALPADKEYC As Integer = &H80000061
    Public Const SIEMENSBUTTONFUNCTION_DIALPADKEYD As Integer = &H80000062
    Public Const SIEMENSBUTTONFUNCTION_ABSENT As Integer = &H80000063
    Public Const SIEMENSBUTTONFUNCTION_HELP As Integer = &H80000064
    Public Const SIEMENSBUTTONFUNCTION_RECORDCHARGES As Integer = &H80000065
    Public Const SIEMENSBUTTONFUNCTION_MAIL As Integer = &H80000066
    Public Const SIEMENSBUTTONFUNCTION_STORETEXT As Integer = &H80000067
    Public Const SIEMENSBUTTONFUNCTION_CALLINGNAMEID As Integer = &H80000068
    Public Const SIEMENSBUTTONFUNCTION_ATNDTRANSFER As Integer = &H80000069
    Public Const SIEMENSBUTTONFUNCTION_ATNDNOTAVAIL As Integer = &H8000006A
    Public Const SIEMENSBUTTONFUNCTION_ALTCONTACT As Integer = &H8000006B
    Public Const SIEMENSBUTTONFUNCTION_BUSYINDICATOR As Integer = &H8000006C
    Public Const SIEMENSBUTTONFUNCTION_ATNDQUEUE As Integer = &H8000006D
    Public Const SIEMENSBUTTONFUNCTION_PLUSMINUS As Integer = &H8000006E
    Public Const SIEMENSBUTTONFUNCTION_ACDAVAILTOGGLE As Integer = &H8000006F
    Public Const SIEMENSBUTTONFUNCTION_MAILBOXMENU As Integer = &H80000070
    Public Const SIEMENSBUTTONFUNCTION_VARFWDPOSTDIAL As Integer = &H80000071
    Public Const SIEMENSBUTTONFUNCTION_SYSTERMMODE As Integer = &H80000072
    Public Const SIEMENSBUTTONFUNCTION_FWDMENU As Integer = &H80000073
    Public Const SIEMENSBUTTONFUNCTION_CAFLOGOFF As Integer = &H80000074
    Public Const SIEMENSBUTTONFUNCTION_CAFGPLOGOFF As Integer = &H80000075
    Public Const SIEMENSBUTTONFUNCTION_CAFAVAIL As Integer = &H80000076
    Public Const SIEMENSBUTTONFUNCTION_CAFGPAVAIL As Integer = &H80000077
    Public Const SIEMENSBUTTONFUNCTION_CAFUNAVAIL As Integer = &H80000078
    Public Const SIEMENSBUTTONFUNCTION_CAFGPUNAVAIL As Integer = &H80000079
    Public Const SIEMENSBUTTONFUNCTION_CAFFORWARD As Integer = &H8000007A
    Public Const SIEMENSBUTTONFUNCTION_CAFFORWARDCAN As Integer = &H8000007B
    Public Const SIEMENSBUTTONFUNCTION_T_VARFWDALL As Integer = &H8000007C
    Public Const SIEMENSBUTTONFUNCTION_T_VARFWDBUSY As Integer = &H8000007D
    Public Const SIEMENSBUTTONFUNCTION_T_VARFWDNA As Integer = &H8000007E
    Public Const SIEMENSBUTTONFUNCTION_T_FIXFWDALL As Integer = &H8000007F
    Public Const SIEMENSBUTTONFUNCTION_T_FIXFWDBUSY As Integer = &H80000080
    Public Const SIEMENSBUTTONFUNCTION_T_FIXFWDNA As Integer = &H80000081
    Public Const SIEMENSBUTTONFUNCTION_CODECALL As Integer = &H80000082
    Public Const SIEMENSBUTTONFUNCTION_MSGRSUMMON As Integer = &H80000083
    Public Const SIEMENSBUTTONFUNCTION_CALLRCDSILENT As Integer = &H80000084
    Public Const SIEMENSBUTTONFUNCTION_STOPHUNT As Integer = &H80000085
    Public Const SIEMENSBUTTONFUNCTION_XFERPUSHPULL As Integer = &H80000086
    Public Const SIEMENSBUTTONFUNCTION_PARKGROUP As Integer = &H80000087
    Public Const SIEMENSBUTTONFUNCTION_VOICECALL As Integer = &H80000088
    Public Const SIEMENSBUTTONFUNCTION_SECRXFER As Integer = &H80000089
    Public Const SIEMENSBUTTONFUNCTION_SECRINTERCEPT As Integer = &H8000008A
    Public Const SIEMENSBUTTONFUNCTION_SECRPICKUP As Integer = &H8000008B
    Public Const SIEMENSBUTTONFUNCTION_TIMEDREMINDER As Integer = &H8000008C
    Public Const SIEMENSBUTTONFUNCTION_FIXEDCONFGROUP As Integer = &H8000008D
    Public Const SIEMENSBUTTONFUNCTION_INTERCOMGROUP As Integer = &H8000008E
    Public Const SIEMENSBUTTONFUNCTION_SPEEDSYSGROUP As Integer = &H8000008F
    Public Const SIEMENSBUTTONFUNCTION_TAFAS As Integer = &H80000090
    Public Const SIEMENSBUTTONFUNCTION_PICKUPGROUP As Integer = &H80000091
    Public Const SIEMENSBUTTONFUNCTION_PARKINTERCOM As Integer = &H80000092
    Public Const SIEMENSBUTTONFUNCTION_RELAYCONTROL As Integer = &H80000093
    Public Const SIEMENSBUTTONFUNCTION_PICKUPINTERCOM As Integer = &H80000094
    Public Const SIEMENSBUTTONFUNCTION_ACDDONOTDISTURB As Integer = &H80000095
    Public Const SIEMENSBUTTONFUNCTION_RELEASETRUNK As Integer = &H80000096
    Public Const SIEMENSBUTTONFUNCTION_REJECTCAMPON As Integer = &H80000097
    Public Const SIEMENSBUTTONFUNCTION_PICKUPCAMPON As Integer = &H80000098
    Public Const SIEMENSBUTTONFUNCTION_CALLWAITINGACT As Integer = &H80000099
    Public Const SIEMENSBUTTONFUNCTION_CAMPONMANUAL As Integer = &H8000009A
    Public Const SIEMENSBUTTONFUNCTION_DIRECTEDPICKUP As Integer = &H8000009B
    Public Const SIEMENSBUTTONFUNCTION_CODELOCK As Integer = &H8000009C
    Public Const SIEMENSBUTTONFUNCTION_GETERRORS As Integer = &H8000009D
    Public Const SIEMENSBUTTONFUNCTION_GETCHARGES As Integer = &H8000009E
    Public Const SIEMENSBUTTONFUNCTION_CLIR As Integer = &H8000009F
    Public Const SIEMENSBUTTONFUNCTION_MONITORRLINE As Integer = &H800000A0
    Public Const SIEMENSBUTTONFUNCTION_SERVICE_MENU As Integer = &H800000A1
    Public Const SIEMENSBUTTONFUNCTION_MENU_SELECT As Integer = &H800000A2
    Public Const SIEMENSBUTTONFUNCTION_MENU_FWD As Integer = &H800000A3
    Public Const SIEMENSBUTTONFUNCTION_MENU_BWD As Integer = &H800000A4
    Public Const SIEMENSBUTTONFUNCTION_MALICIOUSCALLID As Integer = &H800000A5
    Public Const SIEMENSBUTTONFUNCTION_LASTCALLS As Integer = &H800000A6
    Public Const SIEMENSBUTTONFUNCTION_LEAVEMESSAGE As Integer = &H800000A7
    Public Const SIEMENSBUTTONFUNCTION_FIXFWDTRUNK As Integer = &H800000A8
    Public Const SIEMENSBUTTONFUNCTION_DIRECTORY As Integer = &H800000A9
    Public Const SIEMENSBUTTONFUNCTION_DUPLEXVOICECALLPROTECTION As Integer = &H800000AA
    Public Const SIEMENSBUTTONFUNCTION_RETRIEVECALL As Integer = &H800000AB
    Public Const SIEMENSBUTTONFUNCTION_DOOR As Integer = &H800000AC
    Public Const SIEMENSBUTTONFUNCTION_DTMF As Integer = &H800000AD
    Public Const SIEMENSBUTTONFUNCTION_MONITORROOM As Integer = &H800000AE
    Public Const SIEMENSBUTTONFUNCTION_NET_A As Integer = &H800000AF
    Public Const SIEMENSBUTTONFUNCTION_NET_B As Integer = &H800000B0
    Public Const SIEMENSBUTTONFUNCTION_ASSOCIATEDDIALING As Integer = &H800000B1
    Public Const SIEMENSBUTTONFUNCTION_ASSOCIATEDSERVICE As Integer = &H800000B2
    Public Const SIEMENSBUTTONFUNCTION_SHOWWAITINGCALLS As Integer = &H800000B3
    Public Const SIEMENSBUTTONFUNCTION_SPKRONEBCAST As Integer = &H800000B8
    Public Const SIEMENSBUTTONFUNCTION_ADL1 As Integer = &H800000B9
    Public Const SIEMENSBUTTONFUNCTION_ADL2 As Integer = &H800000BA
    Public Const SIEMENSBUTTONFUNCTION_ADL3 As Integer = &H800000BB
    Public Const SIEMENSBUTTONFUNCTION_ADL4 As Integer = &H800000BC
    Public Const SIEMENSBUTTONFUNCTION_AUTOICOM As Integer = &H800000BD
    Public Const SIEMENSBUTTONFUNCTION_TMMS As Integer = &H800000BE
    Public Const SIEMENSBUTTONFUNCTION_CAMPMSGS As Integer = &H800000BF
    Public Const SIEMENSBUTTONFUNCTION_GROUPPICK As Integer = &H800000C0
    Public Const SIEMENSBUTTONFUNCTION_MSGWAITCTRL As Integer = &H800000C1
    Public Const SIEMENSBUTTONFUNCTION_MSGWAIT As Integer = &H800000C2
    Public Const SIEMENSBUTTONFUNCTION_SPKRONEWAY As Integer = &H800000C3
    Public Const SIEMENSBUTTONFUNCTION_ADK As Integer = &H800000C4
    Public Const SIEMENSBUTTONFUNCTION_DSSKEY As Integer = &H800000C5
    Public Const SIEMENSBUTTONFUNCTION_AGTMODEAVL As Integer = &H800000C6
    Public Const SIEMENSBUTTONFUNCTION_AGTMODEUNAV As Integer = &H800000C7
    Public Const SIEMENSBUTTONFUNCTION_AGTMODEWRK As Integer = &H800000C8
    Public Const SIEMENSBUTTONFUNCTION_MANANS As Integer = &H800000C9
    Public Const SIEMENSBUTTONFUNCTION_ACDAGTMSG As Integer = &H800000CA
    Public Const SIEMENSBUTTONFUNCTION_ACDSUPMSG As Integer = &H800000CB
    Public Const SIEMENSBUTTONFUNCTION_ACDEMERMSG As Integer = &H800000CC
    Public Const SIEMENSBUTTONFUNCTION_ACDMONSLNT As Integer = &H800000CD
    Public Const SIEMENSBUTTONFUNCTION_ACDMONTONE As Integer = &H800000CE
    Public Const SIEMENSBUTTONFUNCTION_ACDPRIGRP As Integer = &H800000CF
    Public Const SIEMENSBUTTONFUNCTION_ACDSECGRP As Integer = &H800000D0
    Public Const SIEMENSBUTTONFUNCTION_ACDPRIQUE As Integer = &H800000D1
    Public Const SIEMENSBUTTONFUNCTION_ACDSECQUE As Integer = &H800000D2
    Public Const SIEMENSBUTTONFUNCTION_PROGRAM As Integer = &H800000D3
    Public Const SIEMENSBUTTONFUNCTION_MAILBOX As Integer = &H800000D4
    Public Const SIEMENSBUTTONFUNCTION_HEADSET As Integer = &H800000D5
    Public Const SIEMENSBUTTONFUNCTION_CALLBACKKEY As Integer = &H800000D6
    Public Const SIEMENSBUTTONFUNCTION_PHONEMAIL As Integer = &H800000D7
    Public Const SIEMENSBUTTONFUNCTION_PRIVACY As Integer = &H800000D8
    Public Const SIEMENSBUTTONFUNCTION_TOGGLE As Integer = &H800000D9
    Public Const SIEMENSBUTTONFUNCTION_DATAKEY As Integer = &H800000DA
    Public Const SIEMENSBUTTONFUNCTION_DDSLOCAL As Integer = &H800000DB
    Public Const SIEMENSBUTTONFUNCTION_ACCTNUM As Integer = &H800000DC
    Public Const SIEMENSBUTTONFUNCTION_AGTLOGON As Integer = &H800000DD
    Public Const SIEMENSBUTTONFUNCTION_ACDMSGACK As Integer = &H800000DE
    Public Const SIEMENSBUTTONFUNCTION_ACDMSGSCROLL As Integer = &H800000DF
    Public Const SIEMENSBUTTONFUNCTION_BUZZPRESET As Integer = &H800000E0
    Public Const SIEMENSBUTTONFUNCTION_COSCHANGE As Integer = &H800000E1
    Public Const SIEMENSBUTTONFUNCTION_VARFWDALLINT As Integer = &H800000E2
    Public Const SIEMENSBUTTONFUNCTION_VARFWDALLEXT As Integer = &H800000E3
    Public Const SIEMENSBUTTONFUNCTION_VARFWDBOTH As Integer = &H800000E4
    Public Const SIEMENSBUTTONFUNCTION_VARFWDBUSY As Integer = &H800000E5
    Public Const SIEMENSBUTTONFUNCTION_VARFWDNA As Integer = &H800000E6
    Public Const SIEMENSBUTTONFUNCTION_VARFWDBUSYNA As Integer = &H800000E7
    Public Const SIEMENSBUTTONFUNCTION_VARFWDCANCEL As Integer = &H800000E8
    Public Const SIEMENSBUTTONFUNCTION_FIXFWDACT As Integer = &H800000E9
    Public Const SIEMENSBUTTONFUNCTION_FIXFWDCAN As Integer = &H800000EA
    Public Const SIEMENSBUTTONFUNCTION_PVTHOLD As Integer = &H800000EB
    Public Const SIEMENSBUTTONFUNCTION_STORE As Integer = &H800000EC
    Public Const SIEMENSBUTTONFUNCTION_BADTRUNK As Integer = &H800000ED
    Public Const SIEMENSBUTTONFUNCTION_SPKRFIXONE As Integer = &H800000EE
    Public Const SIEMENSBUTTONFUNCTION_SPKRTWOWAY As Integer = &H800000EF
    Public Const SIEMENSBUTTONFUNCTION_SPKRREJECT As Integer = &H800000F0
    Public Const SIEMENSBUTTONFUNCTION_START As Integer = &H800000F1
    Public Const SIEMENSBUTTONFUNCTION_SYSSPEEDGP2 As Integer = &H800000F5
    Public Const SIEMENSBUTTONFUNCTION_LINEKEY As Integer = &H800000F6
    Public Const SIEMENSBUTTONFUNCTION_OVERRIDE As Integer = &H800000F7
    Public Const SIEMENSBUTTONFUNCTION_CLEAR As Integer = &H800000F8
    Public Const SIEMENSBUTTONFUNCTION_CANCEL As Integer = &H800000F9
    Public Const SIEMENSBUTTONFUNCTION_DTS As Integer = &H800000FA
    Public Const SIEMENSBUTTONFUNCTION_INUSEKEY As Integer = &H800000FB
    Public Const SIEMENSBUTTONFUNCTION_REPEATID As Integer = &H800000FC
    Public Const SIEMENSBUTTONFUNCTION_ROLMPARK As Integer = &H800000FD
    Public Const SIEMENSBUTTONFUNCTION_CONFREMLAST As Integer = &H800000FE
    ''' <summary>
    ''' The last and highest code here, &amp;H800000FF = -2147483393. Because every code in this
    ''' block is negative, it sorts before all the standard button functions when values are
    ''' compared numerically.
    ''' </summary>
    Public Const SIEMENSBUTTONFUNCTION_CALLWTG As Integer = &H800000FF

End Module
