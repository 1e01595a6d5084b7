' Hands out ITransactionScope objects that either wrap a new System.Transactions TransactionScope
' or do nothing, depending on one process-wide flag. The flag is read lazily from an ini setting
' whose folder comes from the registry, then cached. Assigning the property overrides the flag.
Imports System.Transactions
Imports Microsoft.Win32
Imports System.IO

Namespace Common.VB.Classes.Transactions
Public Class TransactionScopeFactory

    Private Shared _TransactionScopesEnabled As Boolean?
    Public Shared Property TransactionScopesEnabled As Boolean
        Get
            ' Only the first read, when no value has been assigned earlier, touches the registry
            ' and the ini file; an assignment skips both.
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
        If (TransactionScopesEnabled) Then
            Return New ActiveTransactionScope(New TransactionScope())
        Else
            Return New InactiveTransactionScope()
        End If
    End Function

    Private Shared Function GetTransactionScopesEnabled() As Boolean
        Dim _PfadVelvelor = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)

        If String.IsNullOrEmpty(_PfadVelvelor) Then
            Throw New Exception("Folgender Registry-Eintrag wurde nicht gefunden:" & vbNewLine &
                                "HKLM\Software\Codex\Pfade\Velvelor")
        End If

        ' TrimEnd avoids a doubled backslash when the registry value already ends with one.
        Dim _IniFilePath As String = _PfadVelvelor.TrimEnd("\"c) & "\calsavex.ini"

        If Not File.Exists(_IniFilePath) Then
            Throw New FileNotFoundException("Folgende Datei wurde nicht gefunden:" & vbNewLine &
                                            _IniFilePath)
        End If

        Dim _Value As String = IniFileHelper.ReadFromIni("Sonstiges", "DTC", "", _IniFilePath)
        ' Only an explicit 0 disables scopes; a missing key returns the empty default and so
        ' enables them.
        Return (_Value <> "0")
    End Function
End Class
End Namespace
