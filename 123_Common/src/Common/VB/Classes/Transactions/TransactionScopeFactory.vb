' Decides once per process whether callers get a real transaction scope or one whose Complete and
' Dispose do nothing, and hands out the matching ITransactionScope. The decision is read lazily
' from an INI file found through the registry and then cached, unless it is set explicitly through
' the property.
Imports System
Imports System.Transactions
Imports Microsoft.Win32
Imports Common.VB.Classes.IniFileHelper
Imports System.IO
Imports Common.VB.Classes

Namespace Common.VB.Classes.Transactions
Public Class TransactionScopeFactory

    Private Shared _TransactionScopesEnabled As Boolean?


    Public Shared Property TransactionScopesEnabled As Boolean
        Get
            ' If the lookup throws, nothing is cached and the next access tries again.
            If Not _TransactionScopesEnabled.HasValue Then
                _TransactionScopesEnabled = GetTransactionScopesEnabled()
            End If

            Return _TransactionScopesEnabled.Value
        End Get

        Set(value As Boolean)
            _TransactionScopesEnabled = value
        End Set
    End Property


    Public Shared Function CreateScope() As ITransactionScope
        If TransactionScopesEnabled Then
            ' The default TransactionScope constructor joins an ambient transaction or starts a
            ' new one.
            Return New ActiveTransactionScope(New TransactionScope)
        Else
            Return New InactiveTransactionScope
        End If
    End Function


    Private Shared Function GetTransactionScopesEnabled() As Boolean
        Dim lstrPfadVelvelor As String

        ' Read through the 32-bit view of HKLM with errors swallowed, so a missing key or an
        ' access problem shows up as an empty result and the exception below.
        lstrPfadVelvelor = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor")
        If String.IsNullOrEmpty(lstrPfadVelvelor) Then Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & vbNewLine & "HKLM\Software\Codex\Pfade\Velvelor")

        ' TrimEnd avoids a doubled separator: "C:\App\" and "C:\App" both give "C:\App\calsavex.ini".
        Dim lstrCalsavexIni As String = lstrPfadVelvelor.TrimEnd("\"c) & "\calsavex.ini"
        If Not File.Exists(lstrCalsavexIni) Then Throw New FileNotFoundException("Folgende Datei wurde nicht gefunden:" & vbNewLine & lstrCalsavexIni)

        ' Only the text "0" disables scopes; "1", any other text, or a missing key (default "")
        ' enables them.
        Return ReadFromIni("Sonstiges", "DTC", "", lstrCalsavexIni) <> "0"
    End Function

End Class
End Namespace
