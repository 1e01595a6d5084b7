Namespace Utils
''' <summary>
''' Values of FEATURE_BROWSER_EMULATION (DWORD) per Internet Explorer version, in ascending order;
''' Default means no value is set for the program.
''' </summary>
Public Enum InternetExplorerCompatibilityMode
    [Default] = 0
    Version7 = 7000
    Version8 = 8000
    Version9 = 9000
    Version10 = 10000
    Version11 = 11000
End Enum
End Namespace
