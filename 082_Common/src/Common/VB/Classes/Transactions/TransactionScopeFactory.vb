' Decides whether callers get a real System.Transactions scope or a do-nothing one. CreateScope
' checks TransactionScopesEnabled, which on its first read takes the flag from an ini file whose
' folder is read from the registry, then caches it. The setter replaces the cached value, so the
' lookup and its exceptions are skipped.
Imports System.IO
Imports System.Transactions

Namespace Common.VB.Classes.Transactions
Public Class TransactionScopeFactory

#Region "Properties"

    Private Shared _TransactionScopesEnabled As Boolean?
    Public Shared Property TransactionScopesEnabled As Boolean
        Get
            ' The lookup runs at most once while no value is cached; every later read reuses the
            ' stored flag.
            If Not _TransactionScopesEnabled.HasValue Then
                _TransactionScopesEnabled = GetTransactionScopesEnabled()
            End If
            Return _TransactionScopesEnabled.Value
        End Get
        Set(value As Boolean)
            _TransactionScopesEnabled = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Public Shared Function CreateScope() As ITransactionScope
        If TransactionScopesEnabled Then
            Return New ActiveTransactionScope(New TransactionScope())
        End If

        Return New InactiveTransactionScope()
    End Function

#End Region

#Region "Private Methods"

    Private Shared Function GetTransactionScopesEnabled() As Boolean
        Dim strEntry As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
        If String.IsNullOrEmpty(strEntry) Then
            Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & vbCrLf & "HKLM\Software\Codex\Pfade\Velvelor")
        End If
        ' TrimEnd prevents a doubled separator, so both "C:\App" and "C:\App\" become
        ' "C:\App\calsavex.ini".
        Dim strFilepath As String = strEntry.TrimEnd("\"c) & "\calsavex.ini"

        If Not File.Exists(strFilepath) Then
            Throw New FileNotFoundException("Folgende Datei wurde nicht gefunden:" & vbCrLf & strFilepath)
        End If

        ' Only an explicit "0" disables scopes; a missing key returns the "" default and so counts
        ' as enabled.
        Return Not (IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", strFilepath) = "0")
    End Function

#End Region

End Class
End Namespace
