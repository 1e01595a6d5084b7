Imports System.Transactions
Imports Common.VB.Interfaces

Namespace Common.VB.Classes.Transactions

	''' <summary>
	''' Klasse zur Erzeugung von TransactionScope-Objekten
	''' </summary>
	Public Class TransactionScopeFactory

		''' <summary>
		''' Nothing until first read. The configuration file is then read once and the result is
		''' cached for the process, unless the setter assigns a value first.
		''' </summary>
		Private Shared _TransactionScopesEnabled As Boolean?

		''' <summary>
		''' Gibt an, ob TransactionScopes verwendet werden
		''' </summary>
		''' <value><c>true</c> wenn TransactionScopes verwendet werden, sonst <c>false</c>.</value>
		Public Shared Property TransactionScopesEnabled() As Boolean
			Get

				If Not _TransactionScopesEnabled.HasValue Then

					_TransactionScopesEnabled = GetTransactionScopesEnabled()

				End If

				Return _TransactionScopesEnabled.Value

			End Get
			Set(ByVal value As Boolean)

				_TransactionScopesEnabled = value

			End Set
		End Property

		''' <summary>
		''' Erzeugt einen TransactionScope
		''' </summary>
		''' <returns>TransactionScope-Objekt</returns>
		Public Shared Function CreateScope() As ITransactionScope

			Dim objTransactionScope As ITransactionScope
			If TransactionScopesEnabled Then

				' A default TransactionScope joins an ambient transaction if one exists, otherwise
				' it starts a new one.
				objTransactionScope = New ActiveTransactionScope(New TransactionScope())

			Else

				objTransactionScope = New InactiveTransactionScope()

			End If
			Return objTransactionScope

		End Function

		''' <summary>
		''' Gets the transaction scopes enabled.
		''' </summary>
		''' <returns></returns>
		''' <exception cref="System.Exception">Folgender Registry-Eintrag wurde nicht gefunden:\r\nHKLM\Software\Codex\Pfade\Velvelor</exception>
		''' <exception cref="System.IO.FileNotFoundException"></exception>
		Private Shared Function GetTransactionScopesEnabled() As Boolean

			' A missing or empty registry value throws here. The cached flag then stays unset, so
			' the next read of the property tries again.
			Dim strRegValue As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
			If String.IsNullOrEmpty(strRegValue) Then

				Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" + Chr(13) + Chr(10) + "HKLM\Software\Codex\Pfade\Velvelor")

			End If

			' TrimEnd avoids a doubled backslash when the registry path already ends with one.
			Dim strINIFileName As String = strRegValue.TrimEnd("\"c) + "\calsavex.ini"
			If Not System.IO.File.Exists(strINIFileName) Then

				Throw New System.IO.FileNotFoundException("Folgende Datei wurde nicht gefunden:" + Chr(13) + Chr(10) + strINIFileName)

			End If

			Dim strDTC As String = IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", strINIFileName)
			' Only an explicit "0" disables transactions. A missing key (default "") or any other
			' value enables them.
			Return strDTC <> "0"

		End Function

	End Class

End Namespace
