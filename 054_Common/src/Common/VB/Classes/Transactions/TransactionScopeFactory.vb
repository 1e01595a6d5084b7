' Hands out ITransactionScope objects that either wrap a real System.Transactions scope or do
' nothing, as TransactionScopesEnabled decides. That flag is read once from a DTC entry in an ini
' file whose folder comes from a 32-bit HKLM registry value. The result is cached unless the flag
' is set directly.
Option Explicit On
Option Strict On

Imports CustomControls
Imports Microsoft.Win32
Imports System.IO
Imports ts = System.Transactions

Namespace Common.VB.Classes.Transactions
Public Class TransactionScopeFactory

	Private Shared _TransactionScopesEnabled As Boolean?

#Region " Properties "

	''' <summary>
	''' Setting the property first skips the registry and ini lookup entirely. A failed lookup
	''' throws from the getter and leaves the cache empty, so the next read tries again.
	''' </summary>
	Public Shared Property TransactionScopesEnabled As Boolean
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

#End Region

#Region " Create Scope "

	Public Shared Function CreateScope() As ITransactionScope
		Dim objTrxScope As ITransactionScope
		If TransactionScopesEnabled Then
			' Aktiv
			objTrxScope = New ActiveTransactionScope(New ts.TransactionScope())
		Else
			' Inaktiv
			objTrxScope = New InactiveTransactionScope()
		End If
		Return objTrxScope
	End Function

#End Region

#Region " Get Transaction Scopes Enabled "

	Private Shared Function GetTransactionScopesEnabled() As Boolean
		'Is Transaction DTC enabled?
		Dim strCalsavexPath As String = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)

		' Check Registry Key
		If String.IsNullOrEmpty(strCalsavexPath) Then
			Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & vbNewLine & "HKLM\Software\Codex\Pfade\Velvelor")
		End If

		Dim strCalsavexIniFilePath As String = strCalsavexPath.TrimEnd("\"c) & "\calsavex.ini"

		' Check ini file
		If Not File.Exists(strCalsavexIniFilePath) Then
			Throw New FileNotFoundException("Folgende Datei wurde nicht gefunden:" & vbNewLine & strCalsavexIniFilePath)
		End If

		Dim strDTC As String = IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", strCalsavexIniFilePath)
		' Only an exact "0" disables scopes; an empty or missing entry enables them.
		Dim bolDTCEnabled As Boolean = strDTC <> "0"

		Return bolDTCEnabled
	End Function

#End Region

End Class
End Namespace
