Namespace CommonWinArchiv.Classes
	''' <summary>
	''' Success is 0 and every error is negative, so a value below zero means failure.
	''' </summary>
	Public Enum EnumErrorCode
		'''<summary>No error</summary>
		[Success] = 0
		'''<summary>Critical error - Abort import</summary>
		CriticalError = -1
		'''<summary>Non critical error (error by single file) - Continue to next file</summary>
		ImportFolderNotFound = -2
		ProjectFolderNotFound = -3
		OutlookNotInstalled = -4
	End Enum
End Namespace
